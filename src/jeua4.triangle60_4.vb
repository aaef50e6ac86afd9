' Handles the release of the draggable piece triangle60_4 on Panel1. A right-button release swaps
' it for triangle60_5; any other release tries to snap it next to a piece already placed. Placed
' pieces are the disabled Panel1 controls named triangleN_M. Three placements are tried in order,
' each only if the earlier ones found nothing: the piece 30 pixels right of a placed piece, 30
' pixels left of one, or 53 pixels below one. After a snap, the piece's other sides are checked
' against exact neighbours, whose colour codes (via couleur_triangle) must match and whose numbers
' (via chiffrage) are paired with the piece's own numbers in a new calculseul form. A mismatch or
' overlap sends the piece back to triangle60_1's position and ends the handler; a kept snap
' increments the counter shown in compteur.
Imports System.Math
Imports System.Media
Partial Public Class jeua4
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Works entirely through fields shared with the rest of jeua4 (operation, couleur, the chiffre
  ''' values, compteurtriangle), so the calls to couleur_triangle and chiffrage must keep their
  ''' order: set the key, call, then read the result field.
  ''' </summary>
  Private Sub triangle60_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_4.MouseUpEvent
    ' A right-button release only swaps the visible piece for triangle60_5 and brings it to the
    ' front, leaving before any flag is reset or any snapping is tried.
    If e.button = 2 Then
      triangle60_4.Visible = False
      triangle60_5.Visible = True
      triangle60_5.BringToFront()
      Exit Sub
    End If
    ' Only button 1 clears the drag flag, but every release that is not button 2 still runs all
    ' the placement passes below, whatever its button.
    If e.button = 1 Then _mouseDown = False
    ' The tr flags are not declared in this handler, so they keep their values between drops and
    ' must be cleared here. For each pass 1 to 3, trg marks the first contact that snapped the
    ' piece, and trd and trh mark the two further sides that found a matching neighbour.
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0
    ' Fixed numbers carried by this piece on its three sides. Each one is paired with the number
    ' read from the touching side of a neighbour when the exercise rows are built.
    chiffre1g = 7
    chiffre1d = 2
    chiffre1h = 5
    ' First pass: try names triangle1_1 to triangle61_5, with an odd second index only. A name
    ' that has no control in Panel1 is skipped, because the inner For Each finds no match.
    For a = 1 To 61 Step 1
      For b = 1 To 5 Step 2
        triangle = "triangle" & a & "_" & b
        For Each ctrl In Panel1.Controls
          If ctrl.Name = triangle Then
            ' Only disabled controls count as placed pieces. Snapping is also allowed only while
            ' the dragged piece's top is above socle1.Top minus one piece height, so a drop down
            ' at the base is not snapped.
            If ctrl.Enabled = False _
            And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
              ' Mid from position 9 drops the eight letters of "triangle", so triangle12_3 gives
              ' the key coul12_3d. couleur_triangle is then relied on to leave that side's colour
              ' code in couleur. This runs for every placed piece, before the distance test.
              couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
              couleur_triangle()
                ' The snap tolerance is 10 pixels either way, inclusive, around the spot 30 pixels
                ' right of the placed piece. Example: ctrl at Top 100, Left 100 and a drop at Top
                ' 108, Left 137 give differences 8 and 7, so the piece is pulled to Top 100, Left
                ' 130.
                If (triangle60_4.Top - ctrl.Top <= 10) _
                And (triangle60_4.Top - ctrl.Top >= -10) _
                And (triangle60_4.Left - (ctrl.Left + 30) <= 10) _
                And (triangle60_4.Left - (ctrl.Left + 30) >= -10) Then
                  ' Only colour codes 3 and 4 on this side accept the piece. Any other code
                  ' returns it to triangle60_1's position and ends the handler at once, without
                  ' looking at the remaining placed pieces.
                  If couleur = 3 Or couleur = 4 Then
                  chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                  ' chiffrage reads the key held in chiffre, and the side's number is then taken
                  ' from chiffred, so the key must be set before the call and copied after it.
                  chiffrage()
                  chiffre2d = chiffred
                  ' The piece is moved to the exact spot so that the later tests (Left + 30, Top -
                  ' 53 and the overlap check) can compare coordinates with plain equality.
                  triangle60_4.Top = ctrl.Top
                  triangle60_4.Left = ctrl.Left + 30
                  ' Disabling marks the piece as placed, so the Enabled = False filters of the
                  ' later scans, including the overlap check, now see it too.
                  triangle60_4.Enabled = False
                  trg1 = 1
                  Else
                  triangle60_4.Top = triangle60_1.Top
                  triangle60_4.Left = triangle60_1.Left
                  Exit Sub
                  End If
                End If
              End If
            End If
        Next
      Next
    Next

    ' Second side of the first pass: look for a placed piece exactly 30 pixels to the right at the
    ' same top. No tolerance is needed, because both pieces sit on snapped coordinates.
    If trg1 = 1 Then
      For c = 1 To 61 Step 1
        For d = 1 To 5 Step 2
          triangle2 = "triangle" & c & "_" & d
          For Each ctrl2 In Panel1.Controls
            If ctrl2.Name = triangle2 Then
              If ctrl2.Enabled = False Then
                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                couleur_triangle()
                If triangle60_4.Left + 30 = ctrl2.Left _
                And triangle60_4.Top = ctrl2.Top Then
                  ' Codes 1 to 4 all accept this side; any other code undoes the snap.
                  If couleur = 1 _
                  Or couleur = 2 _
                  Or couleur = 3 _
                  Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                      chiffrage()
                      chiffre3g = chiffreg
                      trd1 = 1
                    Else
                    triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    ' Re-enabling takes the piece back out of the placed set, since the snap above
                    ' had disabled it before this rejection.
                    triangle60_4.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
    End If

    ' Third side of the first pass: a placed piece exactly 53 pixels above, at the same left, must
    ' show code 2 or 4 on its coul..b side. Its number goes to chiffre4b and sets trh1.
    If trg1 = 1 Then
      For f = 1 To 61 Step 1
        For g = 1 To 5 Step 2
          triangle3 = "triangle" & f & "_" & g
          For Each ctrl3 In Panel1.Controls
            If ctrl3.Name = triangle3 Then
              If ctrl3.Enabled = False Then
                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                couleur_triangle()
                If triangle60_4.Top - 53 = ctrl3.Top _
                And triangle60_4.Left = ctrl3.Left Then
                  If couleur = 2 _
                  Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                    chiffrage()
                    chiffre4b = chiffreb
                    trh1 = 1
                    Else
                    triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    triangle60_4.Enabled = True
                    Exit Sub
                  End If
                  End If
                  End If
                End If
              Next
            Next
          Next
    End If

    ' Overlap check, run whatever the first pass found. If a placed piece with an even second
    ' index sits at exactly the same Top and Left, the drop is undone. The name test is needed
    ' because triangle60_4 falls in this range and, once disabled by a snap, would otherwise match
    ' its own position.
    For h = 1 To 61 Step 1
      For i = 2 To 6 Step 2
        triangle4 = "triangle" & h & "_" & i
        For Each ctrl4 In Panel1.Controls
          If ctrl4.Name = triangle4 Then
            If ctrl4.Enabled = False Then
              If (triangle60_4.Top = ctrl4.Top) _
              And (triangle60_4.Left = ctrl4.Left) _
              And ctrl4.Name <> "triangle60_4" Then
                triangle60_4.Enabled = True
                triangle60_4.Top = triangle60_1.Top
                triangle60_4.Left = triangle60_1.Left
                triangle60_4.Enabled = True
                Exit Sub
              End If
            End If
            End If
          Next
        Next
      Next
    '-------------------------------------------------------- calculseul -------------------------------------------------------------
    If trg1 = 1 Then
      ' Builds the exercise form for the first pass. Each row pairs a neighbour's number with the
      ' piece's own number on the touching side: chiffre2d with chiffre1g, chiffre3g with
      ' chiffre1d, and chiffre4b with chiffre1h.
      Dim unseul = New calculseul
      unseul.Show()
      ' operation sets the sign and the operand order: 1 is "+" in the given order, 2 is "-" with
      ' the larger number first, 3 is "x" in random order, and 4 is ":" with the larger number
      ' first. Example for 2: chiffre2d 3 and chiffre1g 7 fail 3 > 7, so the row reads 7 - 3.
      If operation = 1 Then
        unseul.chiffre1.Text = chiffre2d
        unseul.chiffre2.Text = chiffre1g
        unseul.signe1.Text = "+"
      ElseIf operation = 2 Then
        If chiffre2d > chiffre1g Then
          unseul.chiffre1.Text = chiffre2d
          unseul.chiffre2.Text = chiffre1g
        Else
          unseul.chiffre1.Text = chiffre1g
          unseul.chiffre2.Text = chiffre2d
        End If
        unseul.signe1.Text = "-"
      ElseIf operation = 3 Then
        ' Randomize reseeds Rnd, and because Rnd lies in [0, 1), Int(2 * Rnd() + 1) is 1 or 2. A 1
        ' puts the neighbour's number first; a 2 puts the piece's own number first.
        Randomize()
        mul = Int(2 * Rnd() + 1)
        If mul = 1 Then
          unseul.chiffre1.Text = chiffre2d
          unseul.chiffre2.Text = chiffre1g
        Else
          unseul.chiffre1.Text = chiffre1g
          unseul.chiffre2.Text = chiffre2d
        End If
        unseul.signe1.Text = "x"
      ElseIf operation = 4 Then
        If chiffre2d > chiffre1g Then
          unseul.chiffre1.Text = chiffre2d
          unseul.chiffre2.Text = chiffre1g
        Else
          unseul.chiffre1.Text = chiffre1g
          unseul.chiffre2.Text = chiffre2d
        End If
        unseul.signe1.Text = ":"
      End If
      ' The second and third rows are filled only when their side found a matching neighbour; the
      ' blocks after these mark the missing rows instead.
      If trd1 = 1 Then
        If operation = 1 Then
          unseul.chiffre3.Text = chiffre3g
          unseul.chiffre4.Text = chiffre1d
          unseul.signe2.Text = "+"
        ElseIf operation = 2 Then
          If chiffre3g > chiffre1d Then
            unseul.chiffre3.Text = chiffre3g
            unseul.chiffre4.Text = chiffre1d
          Else
            unseul.chiffre3.Text = chiffre1d
            unseul.chiffre4.Text = chiffre3g
          End If
          unseul.signe2.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)
          If mul = 1 Then
            unseul.chiffre3.Text = chiffre3g
            unseul.chiffre4.Text = chiffre1d
          Else
            unseul.chiffre3.Text = chiffre1d
            unseul.chiffre4.Text = chiffre3g
          End If
          unseul.signe2.Text = "x"
        ElseIf operation = 4 Then
          If chiffre3g > chiffre1d Then
            unseul.chiffre3.Text = chiffre3g
            unseul.chiffre4.Text = chiffre1d
          Else
            unseul.chiffre3.Text = chiffre1d
            unseul.chiffre4.Text = chiffre3g
          End If
          unseul.signe2.Text = ":"
        End If
      End If
      ' Same sign and order rules as the first row, applied to the neighbour above and chiffre1h.
      If trh1 = 1 Then
        If operation = 1 Then
          unseul.chiffre5.Text = chiffre4b
          unseul.chiffre6.Text = chiffre1h
          unseul.signe3.Text = "+"
        ElseIf operation = 2 Then
          If chiffre4b > chiffre1h Then
            unseul.chiffre5.Text = chiffre4b
            unseul.chiffre6.Text = chiffre1h
          Else
            unseul.chiffre5.Text = chiffre1h
            unseul.chiffre6.Text = chiffre4b
          End If
          unseul.signe3.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)
          If mul = 1 Then
            unseul.chiffre5.Text = chiffre4b
            unseul.chiffre6.Text = chiffre1h
          Else
            unseul.chiffre5.Text = chiffre1h
            unseul.chiffre6.Text = chiffre4b
          End If
          unseul.signe3.Text = "x"
        ElseIf operation = 4 Then
          If chiffre4b > chiffre1h Then
            unseul.chiffre5.Text = chiffre4b
            unseul.chiffre6.Text = chiffre1h
          Else
            unseul.chiffre5.Text = chiffre1h
            unseul.chiffre6.Text = chiffre4b
          End If
          unseul.signe3.Text = ":"
        End If
      End If
      ' A side without a neighbour gets "/" in both operands and in its answer box, and the box is
      ' disabled, so only real pairs are asked.
      If trd1 = 0 Then
        unseul.chiffre3.Text = "/"
        unseul.chiffre4.Text = "/"
        unseul.resultat2.Text = "/"
        unseul.resultat2.Enabled = False
      End If
      If trh1 = 0 Then
        unseul.chiffre5.Text = "/"
        unseul.chiffre6.Text = "/"
        unseul.resultat3.Text = "/"
        unseul.resultat3.Enabled = False
      End If
      ' With neither extra side matched, the one remaining row is the whole exercise, so the total
      ' box is marked "/" and disabled as well.
      If trd1 = 0 And trh1 = 0 Then
        unseul.total.Text = "/"
        unseul.total.Enabled = False
      End If
      'lettre multiplication
      If chiffremultiple = 1 Then
        ' When chiffremultiple is 1, the m labels get the text of nombrechiffre followed by " x".
        ' The first row's labels are always filled; the other rows' labels are filled only for
        ' rows with a matched side.
        unseul.m1.Text = nombrechiffre & " x"
        unseul.m2.Text = nombrechiffre & " x"
        If trd1 = 1 Then
          unseul.m3.Text = nombrechiffre & " x"
          unseul.m4.Text = nombrechiffre & " x"
        End If
        If trh1 = 1 Then
          unseul.m5.Text = nombrechiffre & " x"
          unseul.m6.Text = nombrechiffre & " x"
        End If
      End If
    End If
    '----------------------------------------------------------------- calcul multiple droit gauche -----------------------------

    If trg1 = 0 Then
      ' Second pass, tried only when the first pass did not snap. The piece goes 30 pixels left of
      ' a placed piece, whose coul..g side must have code 1 to 4.
      For a = 1 To 61 Step 1
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
              If ctrl.Enabled = False _
            And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                couleur_triangle()
                ' The same 10-pixel tolerance, now around ctrl.Left - 30. Example: ctrl.Left 200
                ' and a drop at Left 165 give 165 - 170 = -5, which is accepted, and the piece
                ' lands at Left 170.
                If (triangle60_4.Top - ctrl.Top <= 10) _
            And (triangle60_4.Top - ctrl.Top >= -10) _
            And (triangle60_4.Left - (ctrl.Left - 30) <= 10) _
            And (triangle60_4.Left - (ctrl.Left - 30) >= -10) Then
                  If couleur = 1 _
                Or couleur = 2 _
                Or couleur = 3 _
                Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                    chiffrage()
                    chiffre2g = chiffreg
                    triangle60_4.Top = ctrl.Top
                    ' The exact snapped position again lets the following side checks use plain
                    ' equality.
                    triangle60_4.Left = ctrl.Left - 30
                    triangle60_4.Enabled = False
                    trg2 = 1
                    gauche = 1
                  Else
                    triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    Exit Sub
                  End If
                End If
              End If
              End If
            Next
          Next
        Next

      ' Further sides of the second pass: a placed piece exactly 30 pixels to the left must show
      ' code 3 or 4 on its coul..d side (sets trd2 and chiffre3d).
      If trg2 = 1 Then
        For c = 1 To 61 Step 1
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.Name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If triangle60_4.Left - 30 = ctrl2.Left _
                  And triangle60_4.Top = ctrl2.Top Then
                    If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                    chiffrage()
                    chiffre3d = chiffred
                    trd2 = 1
                    Else
                    triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    triangle60_4.Enabled = True
                    Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If
        ' A placed piece exactly 53 pixels above, at the same left, must show code 2 or 4 on its
        ' coul..b side; it sets trh2 and reuses chiffre4b.
        If trg2 = 1 Then
          For f = 1 To 61 Step 1
            For g = 1 To 5 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In Panel1.Controls
              If ctrl3.Name = triangle3 Then
                If ctrl3.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                  couleur_triangle()
                  If triangle60_4.Top - 53 = ctrl3.Top _
                  And triangle60_4.Left = ctrl3.Left Then
                    If couleur = 2 _
                    Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                      chiffrage()
                      chiffre4b = chiffreb
                      trh2 = 1
                      Else
                      triangle60_4.Top = triangle60_1.Top
                      triangle60_4.Left = triangle60_1.Left
                      triangle60_4.Enabled = True
                      Exit Sub
                    End If
                    End If
                    End If
                  End If
                Next
              Next
            Next
          End If

      ' Overlap check for the second pass. It sits inside the trg1 = 0 block, so after a
      ' first-pass snap only the earlier check applies.
      For h = 1 To 61 Step 1
        For i = 2 To 6 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
              If ctrl4.Enabled = False Then
                If (triangle60_4.Top = ctrl4.Top) _
          And (triangle60_4.Left = ctrl4.Left) _
            And ctrl4.Name <> "triangle60_4" Then
                  triangle60_4.Enabled = True
                  triangle60_4.Top = triangle60_1.Top
                  triangle60_4.Left = triangle60_1.Left
                  triangle60_4.Enabled = True
                  Exit Sub
                End If
              End If
              End If
            Next
          Next
        Next
      '-------------------------------------------------------- calculseul -------------------------------------------------------------
      If trg2 = 1 Then
        ' Exercise rows for the second pass pair chiffre2g with chiffre1d, chiffre3d with
        ' chiffre1g, and chiffre4b with chiffre1h. The sign rules and "/" handling are the same as
        ' in the first pass.
        Dim unseul = New calculseul
        unseul.Show()
        If operation = 1 Then
          unseul.chiffre1.Text = chiffre2g
          unseul.chiffre2.Text = chiffre1d
          unseul.signe1.Text = "+"
        ElseIf operation = 2 Then
          If chiffre2g > chiffre1d Then
            unseul.chiffre1.Text = chiffre2g
            unseul.chiffre2.Text = chiffre1d
          Else
            unseul.chiffre1.Text = chiffre1d
            unseul.chiffre2.Text = chiffre2g
          End If
          unseul.signe1.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)
          If mul = 1 Then
            unseul.chiffre1.Text = chiffre2g
            unseul.chiffre2.Text = chiffre1d
          Else
            unseul.chiffre1.Text = chiffre1d
            unseul.chiffre2.Text = chiffre2g
          End If
          unseul.signe1.Text = "x"
        ElseIf operation = 4 Then
          If chiffre2g > chiffre1d Then
            unseul.chiffre1.Text = chiffre2g
            unseul.chiffre2.Text = chiffre1d
          Else
            unseul.chiffre1.Text = chiffre1d
            unseul.chiffre2.Text = chiffre2g
          End If
          unseul.signe1.Text = ":"
        End If
        ' The second row uses the left neighbour's number against chiffre1g.
        If trd2 = 1 Then
          If operation = 1 Then
            unseul.chiffre3.Text = chiffre3d
            unseul.chiffre4.Text = chiffre1g
            unseul.signe2.Text = "+"
          ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
              unseul.chiffre3.Text = chiffre3d
              unseul.chiffre4.Text = chiffre1g
            Else
              unseul.chiffre3.Text = chiffre1g
              unseul.chiffre4.Text = chiffre3d
            End If
            unseul.signe2.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
              unseul.chiffre3.Text = chiffre3d
              unseul.chiffre4.Text = chiffre1g
            Else
              unseul.chiffre3.Text = chiffre1g
              unseul.chiffre4.Text = chiffre3d
            End If
            unseul.signe2.Text = "x"
          ElseIf operation = 4 Then
            If chiffre3d > chiffre1g Then
              unseul.chiffre3.Text = chiffre3d
              unseul.chiffre4.Text = chiffre1g
            Else
              unseul.chiffre3.Text = chiffre1g
              unseul.chiffre4.Text = chiffre3d
            End If
            unseul.signe2.Text = ":"
          End If
        End If
        ' The third row uses the neighbour above against chiffre1h, exactly as in the first pass.
        If trh2 = 1 Then
          If operation = 1 Then
            unseul.chiffre5.Text = chiffre4b
            unseul.chiffre6.Text = chiffre1h
            unseul.signe3.Text = "+"
          ElseIf operation = 2 Then
            If chiffre4b > chiffre1h Then
              unseul.chiffre5.Text = chiffre4b
              unseul.chiffre6.Text = chiffre1h
            Else
              unseul.chiffre5.Text = chiffre1h
              unseul.chiffre6.Text = chiffre4b
            End If
            unseul.signe3.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
              unseul.chiffre5.Text = chiffre4b
              unseul.chiffre6.Text = chiffre1h
            Else
              unseul.chiffre5.Text = chiffre1h
              unseul.chiffre6.Text = chiffre4b
            End If
            unseul.signe3.Text = "x"
          ElseIf operation = 4 Then
            If chiffre4b > chiffre1h Then
              unseul.chiffre5.Text = chiffre4b
              unseul.chiffre6.Text = chiffre1h
            Else
              unseul.chiffre5.Text = chiffre1h
              unseul.chiffre6.Text = chiffre4b
            End If
            unseul.signe3.Text = ":"
          End If
        End If
        ' Sides that matched nothing are marked and disabled the same way as in the first pass.
        If trd2 = 0 Then
          unseul.chiffre3.Text = "/"
          unseul.chiffre4.Text = "/"
          unseul.resultat2.Text = "/"
          unseul.resultat2.Enabled = False
        End If
        If trh2 = 0 Then
          unseul.chiffre5.Text = "/"
          unseul.chiffre6.Text = "/"
          unseul.resultat3.Text = "/"
          unseul.resultat3.Enabled = False
        End If
        If trd2 = 0 And trh2 = 0 Then
          unseul.total.Text = "/"
          unseul.total.Enabled = False
        End If
        'lettre multiplication
        If chiffremultiple = 1 Then
          unseul.m1.Text = nombrechiffre & " x"
          unseul.m2.Text = nombrechiffre & " x"
          If trd2 = 1 Then
            unseul.m3.Text = nombrechiffre & " x"
            unseul.m4.Text = nombrechiffre & " x"
          End If
          If trh2 = 1 Then
            unseul.m5.Text = nombrechiffre & " x"
            unseul.m6.Text = nombrechiffre & " x"
          End If
        End If
      End If
    End If


      '------------------------------------------------------------milieu-------------------------
      If trg1 = 0 And trg2 = 0 Then
      ' Third pass, tried only when neither horizontal pass snapped. The piece goes 53 pixels
      ' below a placed piece whose coul..b side has code 2 or 4.
      For a = 1 To 61 Step 1
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
              If ctrl.Enabled = False _
          And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                couleur_triangle()
                ' The target is ctrl.Top + 53 with a 10-pixel tolerance. Example: ctrl.Top 100 and
                ' a drop at Top 160 give 160 - 100 - 53 = 7, which is accepted, and the piece
                ' lands at Top 153 with the neighbour's Left.
                If (triangle60_4.Top - ctrl.Top - 53 <= 10) _
          And (triangle60_4.Top - ctrl.Top - 53 >= -10) _
          And (triangle60_4.Left - ctrl.Left <= 10) _
          And (triangle60_4.Left - ctrl.Left >= -10) Then
                  If couleur = 2 _
          Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                    chiffrage()
                    chiffre2b = chiffreb
                    triangle60_4.Top = ctrl.Top + 53
                    triangle60_4.Left = ctrl.Left
                    triangle60_4.Enabled = False
                    trg3 = 1
                  Else
                   triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next

      ' After the vertical snap, the horizontal sides are checked exactly. A placed piece 30
      ' pixels to the left needs code 3 or 4 on coul..d (sets trd3 and chiffre3d).
      If trg3 = 1 Then
        For c = 1 To 61 Step 1
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.Name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If triangle60_4.Left - 30 = ctrl2.Left _
          And triangle60_4.Top = ctrl2.Top Then
                    If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                    chiffrage()
                    chiffre3d = chiffred
                    trd3 = 1
                    Else
                    triangle60_4.Top = triangle60_1.Top
                    triangle60_4.Left = triangle60_1.Left
                    triangle60_4.Enabled = True
                    Exit Sub
                    End If
                  End If
                  End If
                  End If
              Next
            Next
          Next
        End If
        ' A placed piece 30 pixels to the right needs code 1 to 4 on coul..g; it sets trh3 and
        ' chiffre4g.
        If trg3 = 1 Then
          For f = 1 To 61 Step 1
            For g = 1 To 5 Step 2
              triangle3 = "triangle" & f & "_" & g
              For Each ctrl3 In Panel1.Controls
                If ctrl3.Name = triangle3 Then
                  If ctrl3.Enabled = False Then
                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                    couleur_triangle()
                    If triangle60_4.Left + 30 = ctrl3.Left _
          And triangle60_4.Top = ctrl3.Top Then
                      If couleur = 1 _
          Or couleur = 2 _
          Or couleur = 3 _
          Or couleur = 4 Then
                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                        chiffrage()
                        chiffre4g = chiffreg
                        trh3 = 1
                      Else
                        triangle60_4.Top = triangle60_1.Top
                        triangle60_4.Left = triangle60_1.Left
                        triangle60_4.Enabled = True
                        Exit Sub
                      End If
                    End If
                    End If
                    End If
                Next
              Next
            Next
          End If

          ' Overlap check for the third pass, reached only when the first two passes did not snap.
          For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
              triangle4 = "triangle" & h & "_" & i
              For Each ctrl4 In Panel1.Controls
                If ctrl4.Name = triangle4 Then
                  If ctrl4.Enabled = False Then
                    If (triangle60_4.Top = ctrl4.Top) _
          And (triangle60_4.Left = ctrl4.Left) _
          And ctrl4.Name <> "triangle60_4" Then
                      triangle60_4.Enabled = True
                      triangle60_4.Top = triangle60_1.Top
                      triangle60_4.Left = triangle60_1.Left
                      triangle60_4.Enabled = True
                      Exit Sub
                    End If
                  End If
                  End If
                Next
              Next
            Next
        '-------------------------------------------------------- calculseul -------------------------------------------------------------
        If trg3 = 1 Then
          ' Exercise rows for the third pass pair chiffre2b with chiffre1h, chiffre3d with
          ' chiffre1g, and chiffre4g with chiffre1d. The rest mirrors the earlier passes.
          Dim unseul = New calculseul
          unseul.Show()
          If operation = 1 Then
            unseul.chiffre1.Text = chiffre2b
            unseul.chiffre2.Text = chiffre1h
            unseul.signe1.Text = "+"
          ElseIf operation = 2 Then
            If chiffre2b > chiffre1h Then
              unseul.chiffre1.Text = chiffre2b
              unseul.chiffre2.Text = chiffre1h
            Else
              unseul.chiffre1.Text = chiffre1h
              unseul.chiffre2.Text = chiffre2b
            End If
            unseul.signe1.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
              unseul.chiffre1.Text = chiffre2b
              unseul.chiffre2.Text = chiffre1h
            Else
              unseul.chiffre1.Text = chiffre1h
              unseul.chiffre2.Text = chiffre2b
            End If
            unseul.signe1.Text = "x"
          ElseIf operation = 4 Then
            If chiffre2b > chiffre1h Then
              unseul.chiffre1.Text = chiffre2b
              unseul.chiffre2.Text = chiffre1h
            Else
              unseul.chiffre1.Text = chiffre1h
              unseul.chiffre2.Text = chiffre2b
            End If
            unseul.signe1.Text = ":"
          End If
          If trd3 = 1 Then
            If operation = 1 Then
              unseul.chiffre3.Text = chiffre3d
              unseul.chiffre4.Text = chiffre1g
              unseul.signe2.Text = "+"
            ElseIf operation = 2 Then
              If chiffre3d > chiffre1g Then
                unseul.chiffre3.Text = chiffre3d
                unseul.chiffre4.Text = chiffre1g
              Else
                unseul.chiffre3.Text = chiffre1g
                unseul.chiffre4.Text = chiffre3d
              End If
              unseul.signe2.Text = "-"
            ElseIf operation = 3 Then
              Randomize()
              mul = Int(2 * Rnd() + 1)
              If mul = 1 Then
                unseul.chiffre3.Text = chiffre3d
                unseul.chiffre4.Text = chiffre1g
              Else
                unseul.chiffre3.Text = chiffre1g
                unseul.chiffre4.Text = chiffre3d
              End If
              unseul.signe2.Text = "x"
            ElseIf operation = 4 Then
              If chiffre3d > chiffre1g Then
                unseul.chiffre3.Text = chiffre3d
                unseul.chiffre4.Text = chiffre1g
              Else
                unseul.chiffre3.Text = chiffre1g
                unseul.chiffre4.Text = chiffre3d
              End If
              unseul.signe2.Text = ":"
            End If
          End If
          ' The third row here comes from the right-hand neighbour, so it is paired with chiffre1d
          ' rather than chiffre1h.
          If trh3 = 1 Then
            If operation = 1 Then
              unseul.chiffre5.Text = chiffre4g
              unseul.chiffre6.Text = chiffre1d
              unseul.signe3.Text = "+"
            ElseIf operation = 2 Then
              If chiffre4g > chiffre1d Then
                unseul.chiffre5.Text = chiffre4g
                unseul.chiffre6.Text = chiffre1d
              Else
                unseul.chiffre5.Text = chiffre1d
                unseul.chiffre6.Text = chiffre4g
              End If
              unseul.signe3.Text = "-"
            ElseIf operation = 3 Then
              Randomize()
              mul = Int(2 * Rnd() + 1)
              If mul = 1 Then
                unseul.chiffre5.Text = chiffre4g
                unseul.chiffre6.Text = chiffre1d
              Else
                unseul.chiffre5.Text = chiffre1d
                unseul.chiffre6.Text = chiffre4g
              End If
              unseul.signe3.Text = "x"
            ElseIf operation = 4 Then
              If chiffre4g > chiffre1d Then
                unseul.chiffre5.Text = chiffre4g
                unseul.chiffre6.Text = chiffre1d
              Else
                unseul.chiffre5.Text = chiffre1d
                unseul.chiffre6.Text = chiffre4g
              End If
              unseul.signe3.Text = ":"
            End If
          End If
          ' Missing sides are marked with "/" and their answer boxes disabled, as in the other
          ' passes.
          If trd3 = 0 Then
            unseul.chiffre3.Text = "/"
            unseul.chiffre4.Text = "/"
            unseul.resultat2.Text = "/"
            unseul.resultat2.Enabled = False
          End If
          If trh3 = 0 Then
            unseul.chiffre5.Text = "/"
            unseul.chiffre6.Text = "/"
            unseul.resultat3.Text = "/"
            unseul.resultat3.Enabled = False
          End If
          If trd3 = 0 And trh3 = 0 Then
            unseul.total.Text = "/"
            unseul.total.Enabled = False
          End If
          'lettre multiplication
          If chiffremultiple = 1 Then
            unseul.m1.Text = nombrechiffre & " x"
            unseul.m2.Text = nombrechiffre & " x"
            If trd3 = 1 Then
              unseul.m3.Text = nombrechiffre & " x"
              unseul.m4.Text = nombrechiffre & " x"
            End If
            If trh3 = 1 Then
              unseul.m5.Text = nombrechiffre & " x"
              unseul.m6.Text = nombrechiffre & " x"
            End If
          End If
        End If
      End If

      '----------------------------------------------------------compteur-------------------------------------------------------
      If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
      ' No pass snapped, so the piece simply returns to triangle60_1's position.
      triangle60_4.Top = triangle60_1.Top
      triangle60_4.Left = triangle60_1.Left
      End If
      ' Rejected drops have already left through Exit Sub, so this counts only snaps that passed
      ' every side check and the overlap check; compteur then shows the new count.
      If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
        compteurtriangle = compteurtriangle + 1
        compteur.Text = compteurtriangle
      End If

    End Sub
  End Class
