' Handles the release of the draggable triangle piece triangle50_6 inside Panel1: it tries to snap
' the piece against an already placed odd-numbered piece, checks the touching sides, and if the
' fit is allowed opens a calculseul form holding up to three number pairs to work out. Three
' placement passes run in order, anchoring on a piece to the left (trg1), to the right (trg2),
' then above (trg3); each later pass runs only if the earlier ones found no anchor. Side colours
' and numbers pass through shared fields: couleur1 is set before couleur_triangle and couleur is
' read after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreb are read
' after it. A rejected or unplaced drop sends the piece back to triangle50_1's position, while an
' accepted one increments compteurtriangle.
Partial Public Class seul

  ''' <summary>
  ''' Every exit point that rejects a drop moves the piece back onto triangle50_1's Top and Left and
  ''' leaves before the form or the counter is touched, so only drops that reach the end of a pass
  ''' are counted.
  ''' </summary>
  Private Sub triangle50_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_6.MouseUpEvent
    ' Right-click hides this piece and shows triangle50_1 in front in its place; none of the
    ' placement logic runs for it.
    If e.button = 2 Then
      triangle50_6.Visible = False
      triangle50_1.Visible = True
      triangle50_1.BringToFront()
      Exit Sub

    End If

    ' _mouseDown is cleared only for the left button; any other button that is not the right one
    ' still runs the snapping below.
    If e.button = 1 Then
      _mouseDown = False
    End If

    ' Each flag is reset on every release: trgN marks that pass N found an anchor, while trdN and
    ' trhN mark the second and third neighbour pairs of that pass and decide which rows of the
    ' calculation form are filled or blanked with "/".
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0

    ' These are the numbers on this piece's own three sides, and each neighbour's number is paired
    ' with one of them: chiffre1g (2) with a neighbour's d side, chiffre1d (5) with a g side, and
    ' chiffre1h (6) with a b side.
    chiffre1g = 2
    chiffre1d = 5
    chiffre1h = 6

    ' Pass 1 looks for a placed odd-numbered piece (suffix _1, _3 or _5, in groups 1 to 61) lying
    ' about 30 units to the left of the drop point; each built name is matched against
    ' Panel1.Controls by a full scan of the panel.
    For a = 1 To 61
      For b = 1 To 5 Step 2
        triangle = "triangle" & a & "_" & b
        For Each ctrl In Panel1.Controls
          If ctrl.name = triangle Then
            ' Disabled marks a piece already fixed in place. Because of the height check, a piece
            ' dropped lower than triangle1_1's height above socle1's top is never snapped in this
            ' pass.
            If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.height Then
              ' Mid from character 9 drops the eight letters of "triangle", so triangle12_3 gives
              ' couleur1 = "coul12_3d", the d side of that piece; couleur_triangle runs before the
              ' distance test, for every placed piece visited.
              couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
              couleur_triangle()
              ' The tolerance is ten units each way around the target (ctrl.Top, ctrl.Left + 30).
              ' A drop at Top 205, Left 138 next to a piece at Top 200, Left 100 gives differences
              ' of 5 and 8, so it snaps.
              If triangle50_6.Top - ctrl.Top <= 10 And triangle50_6.Top - ctrl.Top >= -10 And triangle50_6.Left - (ctrl.Left + 30) <= 10 And triangle50_6.Left - (ctrl.Left + 30) >= -10 Then
                ' On a d side, colour codes 1 to 4 are accepted; any other code rejects the drop
                ' outright.
                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                  chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                  chiffrage()
                  ' chiffrage receives the same coul…d name, and its chiffred result becomes the
                  ' neighbour operand of row one.
                  chiffre2d = chiffred
                  triangle50_6.Top = ctrl.Top
                  triangle50_6.Left = ctrl.Left + 30
                  triangle50_6.Enabled = False
                  ' Snapping aligns the piece exactly and disables it. The later neighbour and
                  ' overlap checks depend on this, because they compare positions with = and not
                  ' with a tolerance.
                  trg1 = 1
                Else
                  ' On rejection the piece returns to triangle50_1's position and the handler
                  ' leaves with no flag counted.
                  triangle50_6.Top = triangle50_1.Top
                  triangle50_6.Left = triangle50_1.Left
                  Exit Sub
                End If
              End If
            End If
          End If
        Next
      Next
    Next

    ' With the anchor fixed, this looks for a placed piece exactly 30 units to the right; its g
    ' side must carry colour 1 or 4, or the whole drop is undone.
    If trg1 = 1 Then
      For c = 1 To 61
        For d = 1 To 5 Step 2
          triangle2 = "triangle" & c & "_" & d
          For Each ctrl2 In Panel1.Controls
            If ctrl2.name = triangle2 Then
              If ctrl2.Enabled = False Then
                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                couleur_triangle()
                ' Exact comparisons are enough here because the piece has just been aligned
                ' exactly to its anchor.
                If triangle50_6.Left + 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                  If couleur = 1 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                    chiffrage()
                    chiffre3g = chiffreg
                    trd1 = 1
                  Else
                    ' Enabled is restored because the piece was disabled when it snapped, and
                    ' after this rejection it is no longer placed.
                    triangle50_6.Top = triangle50_1.Top
                    triangle50_6.Left = triangle50_1.Left
                    triangle50_6.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
    End If

    ' This also looks for a placed piece directly above, with Top smaller by exactly 53 and the
    ' same Left; its b side must carry colour 3 or 4.
    If trg1 = 1 Then
      For f = 1 To 61
        For g = 1 To 5 Step 2
          triangle3 = "triangle" & f & "_" & g
          For Each ctrl3 In Panel1.Controls
            If ctrl3.name = triangle3 Then
              If ctrl3.Enabled = False Then
                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                couleur_triangle()
                If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then
                  If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                    chiffrage()
                    chiffre4b = chiffreb
                    trh1 = 1
                  Else
                    triangle50_6.Top = triangle50_1.Top
                    triangle50_6.Left = triangle50_1.Left
                    triangle50_6.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
    End If


    ' Overlap check over even-numbered pieces (_2, _4, _6): if another placed one already sits at
    ' exactly this position, the drop is undone. It runs even when pass 1 found no anchor.
    For h = 1 To 61
      For i = 2 To 6 Step 2
        triangle4 = "triangle" & h & "_" & i
        For Each ctrl4 In Panel1.Controls
          If ctrl4.name = triangle4 Then
            If ctrl4.Enabled = False Then
              ' The name test excludes this piece itself, which after snapping is disabled and at
              ' its own position and would otherwise match every snapped drop.
              If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.name <> "triangle50_6" Then
                ' The flags stay set, but Exit Sub skips the form and the counter, so an
                ' overlapping drop counts for nothing.
                triangle50_6.Enabled = True
                triangle50_6.Top = triangle50_1.Top
                triangle50_6.Left = triangle50_1.Left
                triangle50_6.Enabled = True
                Exit Sub
              End If
            End If
          End If
        Next
      Next
    Next
    If trg1 = 1 Then
      ' A new calculseul form is created for each accepted drop. Row 1 pairs the anchor's d number
      ' with chiffre1g, row 2 the right neighbour's g number with chiffre1d, and row 3 the upper
      ' neighbour's b number with chiffre1h.
      Dim calcul_seul As New calculseul
      calcul_seul.Show()
      Timer2.Enabled = True
      valide.Text = "1"

      ' operation selects the sign: 1 is addition with the neighbour's number first, 2
      ' subtraction, 3 multiplication and 4 division.
      If operation = 1 Then
        calcul_seul.chiffre1.Text = chiffre2d
        calcul_seul.chiffre2.Text = chiffre1g
        calcul_seul.signe1.Text = "+"
      ElseIf operation = 2 Then
        ' The operand that compares greater goes first, so with chiffre2d = 7 and chiffre1g = 2
        ' the row reads 7 - 2. On a tie the Else branch puts chiffre1g first, which shows the same
        ' two numbers.
        If chiffre2d > chiffre1g Then
          calcul_seul.chiffre1.Text = chiffre2d
          calcul_seul.chiffre2.Text = chiffre1g
        Else
          calcul_seul.chiffre1.Text = chiffre1g
          calcul_seul.chiffre2.Text = chiffre2d
        End If
        calcul_seul.signe1.Text = "-"
      ElseIf operation = 3 Then
        Randomize()
        ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds, giving a
        ' random operand order for the product.
        mul = Int((2 * Rnd()) + 1)
        If mul = 1 Then
          calcul_seul.chiffre1.Text = chiffre2d
          calcul_seul.chiffre2.Text = chiffre1g
        Else
          calcul_seul.chiffre1.Text = chiffre1g
          calcul_seul.chiffre2.Text = chiffre2d
        End If
        calcul_seul.signe1.Text = "x"
      ElseIf operation = 4 Then
        ' Division puts the greater operand first, as subtraction does; nothing here checks that
        ' it divides evenly.
        If chiffre2d > chiffre1g Then
          calcul_seul.chiffre1.Text = chiffre2d
          calcul_seul.chiffre2.Text = chiffre1g
        Else
          calcul_seul.chiffre1.Text = chiffre1g
          calcul_seul.chiffre2.Text = chiffre2d
        End If
        calcul_seul.signe1.Text = ":"
      End If
      ' Row 2 is filled only when the right-hand neighbour was found; the operand rules per
      ' operation are the same as for row 1.
      If trd1 = 1 Then
        If operation = 1 Then
          calcul_seul.chiffre3.Text = chiffre3g
          calcul_seul.chiffre4.Text = chiffre1d
          calcul_seul.signe2.Text = "+"
        ElseIf operation = 2 Then
          If chiffre3g > chiffre1d Then
            calcul_seul.chiffre3.Text = chiffre3g
            calcul_seul.chiffre4.Text = chiffre1d
          Else
            calcul_seul.chiffre3.Text = chiffre1d
            calcul_seul.chiffre4.Text = chiffre3g
          End If
          calcul_seul.signe2.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int((2 * Rnd()) + 1)
          If mul = 1 Then
            calcul_seul.chiffre3.Text = chiffre3g
            calcul_seul.chiffre4.Text = chiffre1d
          Else
            calcul_seul.chiffre3.Text = chiffre1d
            calcul_seul.chiffre4.Text = chiffre3g
          End If
          calcul_seul.signe2.Text = "x"
        ElseIf operation = 4 Then
          If chiffre3g > chiffre1d Then
            calcul_seul.chiffre3.Text = chiffre3g
            calcul_seul.chiffre4.Text = chiffre1d
          Else
            calcul_seul.chiffre3.Text = chiffre1d
            calcul_seul.chiffre4.Text = chiffre3g
          End If
          calcul_seul.signe2.Text = ":"
        End If

      End If

      ' Row 3 pairs the upper neighbour's b number with chiffre1h under the same rules.
      If trh1 = 1 Then
        If operation = 1 Then
          calcul_seul.chiffre5.Text = chiffre4b
          calcul_seul.chiffre6.Text = chiffre1h
          calcul_seul.signe3.Text = "+"
        ElseIf operation = 2 Then
          If chiffre4b > chiffre1h Then
            calcul_seul.chiffre5.Text = chiffre4b
            calcul_seul.chiffre6.Text = chiffre1h
          Else
            calcul_seul.chiffre5.Text = chiffre1h
            calcul_seul.chiffre6.Text = chiffre4b
          End If
          calcul_seul.signe3.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int((2 * Rnd()) + 1)
          If mul = 1 Then
            calcul_seul.chiffre5.Text = chiffre4b
            calcul_seul.chiffre6.Text = chiffre1h
          Else
            calcul_seul.chiffre5.Text = chiffre1h
            calcul_seul.chiffre6.Text = chiffre4b
          End If
          calcul_seul.signe3.Text = "x"
        ElseIf operation = 4 Then
          If chiffre4b > chiffre1h Then
            calcul_seul.chiffre5.Text = chiffre4b
            calcul_seul.chiffre6.Text = chiffre1h
          Else
            calcul_seul.chiffre5.Text = chiffre1h
            calcul_seul.chiffre6.Text = chiffre4b
          End If
          calcul_seul.signe3.Text = ":"
        End If

      End If
      ' Rows without a neighbour show "/" in both operands and the result box, and that result box
      ' is disabled.
      If trd1 = 0 Then
        calcul_seul.chiffre3.Text = "/"
        calcul_seul.chiffre4.Text = "/"
        calcul_seul.resultat2.Text = "/"
        calcul_seul.resultat2.Enabled = False
      End If
      If trh1 = 0 Then
        calcul_seul.chiffre5.Text = "/"
        calcul_seul.chiffre6.Text = "/"
        calcul_seul.resultat3.Text = "/"
        calcul_seul.resultat3.Enabled = False
      End If
      ' With neither extra row present, the total box is blanked and disabled as well, leaving row
      ' 1 as the only entry.
      If trd1 = 0 And trh1 = 0 Then
        calcul_seul.total.Text = "/"
        calcul_seul.total.Enabled = False
      End If

      ' With chiffremultiple = 1, the m labels of each filled row get nombrechiffre followed by "
      ' x"; rows blanked with "/" keep their labels untouched.
      If chiffremultiple = 1 Then
        calcul_seul.m1.Text = nombrechiffre & " x"
        calcul_seul.m2.Text = nombrechiffre & " x"

        If trd1 = 1 Then
          calcul_seul.m3.Text = nombrechiffre & " x"
          calcul_seul.m4.Text = nombrechiffre & " x"
        End If
        If trh1 = 1 Then
          calcul_seul.m5.Text = nombrechiffre & " x"
          calcul_seul.m6.Text = nombrechiffre & " x"
        End If

      End If
    End If

    ' Pass 2 runs only when pass 1 found no anchor. The piece is now tried about 30 units to the
    ' left of a placed piece, snapping to ctrl.Left - 30 and testing that piece's g side.
    If trg1 = 0 Then
      For a = 1 To 61
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.name = triangle Then
              If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                couleur_triangle()
                ' For example, a placed piece at Left 100 gives a target Left of 70, so a drop at
                ' Left 78 and within ten units of its Top is taken.
                If triangle50_6.Top - ctrl.Top <= 10 And triangle50_6.Top - ctrl.Top >= -10 And triangle50_6.Left - (ctrl.Left - 30) <= 10 And triangle50_6.Left - (ctrl.Left - 30) >= -10 Then
                  If couleur = 1 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                    chiffrage()
                    chiffre2g = chiffreg
                    triangle50_6.Top = ctrl.Top
                    triangle50_6.Left = ctrl.Left - 30
                    triangle50_6.Enabled = False
                    trg2 = 1
                    ' gauche is set only by this pass, alongside trg2.
                    gauche = 1
                  Else
                    triangle50_6.Top = triangle50_1.Top
                    triangle50_6.Left = triangle50_1.Left
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
      ' The second neighbour lies on the other side, exactly 30 units to the left, and its d side
      ' accepts codes 1 to 4. The upper neighbour is then searched exactly as in pass 1.
      If trg2 = 1 Then
        For c = 1 To 61
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd2 = 1
                    Else
                      triangle50_6.Top = triangle50_1.Top
                      triangle50_6.Left = triangle50_1.Left
                      triangle50_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If

      If trg2 = 1 Then
        For f = 1 To 61
          For g = 1 To 5 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In Panel1.Controls
              If ctrl3.name = triangle3 Then
                If ctrl3.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                  couleur_triangle()
                  If triangle50_6.Top - 53 = ctrl3.Top And triangle50_6.Left = ctrl3.Left Then
                    If couleur = 3 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                      chiffrage()
                      chiffre4b = chiffreb
                      trh2 = 1
                    Else
                      triangle50_6.Top = triangle50_1.Top
                      triangle50_6.Left = triangle50_1.Left
                      triangle50_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If

      ' This is the same overlap check as after pass 1, run before the form is built so an
      ' overlapping drop never opens one.
      For h = 1 To 61
        For i = 2 To 6 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In Panel1.Controls
            If ctrl4.name = triangle4 Then
              If ctrl4.Enabled = False Then
                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.name <> "triangle50_6" Then
                  triangle50_6.Enabled = True
                  triangle50_6.Top = triangle50_1.Top
                  triangle50_6.Left = triangle50_1.Left
                  triangle50_6.Enabled = True
                  Exit Sub
                End If
              End If
            End If
          Next
        Next
      Next

      ' Row pairings for pass 2 are the anchor's g number with chiffre1d, the left neighbour's d
      ' number with chiffre1g, and the upper neighbour's b number with chiffre1h. The operand
      ' order per operation matches pass 1.
      If trg2 = 1 Then
        Dim calcul_seul As New calculseul
        calcul_seul.Show()
        Timer2.Enabled = True
        valide.Text = "1"

        If operation = 1 Then
          calcul_seul.chiffre1.Text = chiffre2g
          calcul_seul.chiffre2.Text = chiffre1d
          calcul_seul.signe1.Text = "+"
        ElseIf operation = 2 Then
          If chiffre2g > chiffre1d Then
            calcul_seul.chiffre1.Text = chiffre2g
            calcul_seul.chiffre2.Text = chiffre1d
          Else
            calcul_seul.chiffre1.Text = chiffre1d
            calcul_seul.chiffre2.Text = chiffre2g
          End If
          calcul_seul.signe1.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int((2 * Rnd()) + 1)
          If mul = 1 Then
            calcul_seul.chiffre1.Text = chiffre2g
            calcul_seul.chiffre2.Text = chiffre1d
          Else
            calcul_seul.chiffre1.Text = chiffre1d
            calcul_seul.chiffre2.Text = chiffre2g
          End If
          calcul_seul.signe1.Text = "x"
        ElseIf operation = 4 Then
          If chiffre2g > chiffre1d Then
            calcul_seul.chiffre1.Text = chiffre2g
            calcul_seul.chiffre2.Text = chiffre1d
          Else
            calcul_seul.chiffre1.Text = chiffre1d
            calcul_seul.chiffre2.Text = chiffre2g
          End If
          calcul_seul.signe1.Text = ":"
        End If
        ' Row 2 appears only if the left-hand neighbour was found; otherwise the "/" blanking
        ' below applies.
        If trd2 = 1 Then
          If operation = 1 Then
            calcul_seul.chiffre3.Text = chiffre3d
            calcul_seul.chiffre4.Text = chiffre1g
            calcul_seul.signe2.Text = "+"
          ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = "x"
          ElseIf operation = 4 Then
            If chiffre3d > chiffre1g Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = ":"
          End If
        End If
        ' Row 3 reuses chiffre4b, which in this pass comes from the upper neighbour search just
        ' above.
        If trh2 = 1 Then
          If operation = 1 Then
            calcul_seul.chiffre5.Text = chiffre4b
            calcul_seul.chiffre6.Text = chiffre1h
            calcul_seul.signe3.Text = "+"
          ElseIf operation = 2 Then
            If chiffre4b > chiffre1h Then
              calcul_seul.chiffre5.Text = chiffre4b
              calcul_seul.chiffre6.Text = chiffre1h
            Else
              calcul_seul.chiffre5.Text = chiffre1h
              calcul_seul.chiffre6.Text = chiffre4b
            End If
            calcul_seul.signe3.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
              calcul_seul.chiffre5.Text = chiffre4b
              calcul_seul.chiffre6.Text = chiffre1h
            Else
              calcul_seul.chiffre5.Text = chiffre1h
              calcul_seul.chiffre6.Text = chiffre4b
            End If
            calcul_seul.signe3.Text = "x"
          ElseIf operation = 4 Then
            If chiffre4b > chiffre1h Then
              calcul_seul.chiffre5.Text = chiffre4b
              calcul_seul.chiffre6.Text = chiffre1h
            Else
              calcul_seul.chiffre5.Text = chiffre1h
              calcul_seul.chiffre6.Text = chiffre4b
            End If
            calcul_seul.signe3.Text = ":"
          End If
        End If
        If trd2 = 0 Then
          calcul_seul.chiffre3.Text = "/"
          calcul_seul.chiffre4.Text = "/"
          calcul_seul.resultat2.Text = "/"
          calcul_seul.resultat2.Enabled = False
        End If
        If trh2 = 0 Then
          calcul_seul.chiffre5.Text = "/"
          calcul_seul.chiffre6.Text = "/"
          calcul_seul.resultat3.Text = "/"
          calcul_seul.resultat3.Enabled = False
        End If
        If trd2 = 0 And trh2 = 0 Then
          calcul_seul.total.Text = "/"
          calcul_seul.total.Enabled = False
        End If

        If chiffremultiple = 1 Then
          calcul_seul.m1.Text = nombrechiffre & " x"
          calcul_seul.m2.Text = nombrechiffre & " x"
          If trd2 = 1 Then
            calcul_seul.m3.Text = nombrechiffre & " x"
            calcul_seul.m4.Text = nombrechiffre & " x"
          End If
          If trh2 = 1 Then
            calcul_seul.m5.Text = nombrechiffre & " x"
            calcul_seul.m6.Text = nombrechiffre & " x"
          End If

        End If
      End If
    End If

    ' Pass 3 runs only when neither side pass found an anchor. It tries to place the piece 53
    ' units below a placed piece and tests that piece's b side.
    If trg1 = 0 And trg2 = 0 Then

      For a = 1 To 61
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.name = triangle Then
              If ctrl.Enabled = False And triangle50_6.Top < socle1.Top - triangle1_1.height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                couleur_triangle()
                ' The offsets subtract the 53-unit step first, so a piece at Top 100, Left 40
                ' takes drops with Top between 143 and 163 and Left between 30 and 50.
                If triangle50_6.Top - ctrl.Top - 53 <= 10 And triangle50_6.Top - ctrl.Top - 53 >= -10 And triangle50_6.Left - ctrl.Left <= 10 And triangle50_6.Left - ctrl.Left >= -10 Then
                  If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                    chiffrage()
                    chiffre2b = chiffreb
                    ' The snapped position is exactly one 53-unit step below the anchor, with the
                    ' same Left.
                    triangle50_6.Top = ctrl.Top + 53
                    triangle50_6.Left = ctrl.Left
                    triangle50_6.Enabled = False
                    trg3 = 1
                  Else
                    triangle50_6.Top = triangle50_1.Top
                    triangle50_6.Left = triangle50_1.Left
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next

      ' Neighbours here are found beside the piece. One 30 units to the left (d side, codes 1 to
      ' 4) fills row 2, and one 30 units to the right (g side, codes 1 or 4) fills row 3, so in
      ' this pass trh3 marks a side neighbour, not one above.
      If trg3 = 1 Then
        For c = 1 To 61
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If triangle50_6.Left - 30 = ctrl2.Left And triangle50_6.Top = ctrl2.Top Then
                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd3 = 1
                    Else
                      triangle50_6.Top = triangle50_1.Top
                      triangle50_6.Left = triangle50_1.Left
                      triangle50_6.Enabled = True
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
          For g = 1 To 5 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In Panel1.Controls
              If ctrl3.name = triangle3 Then
                If ctrl3.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                  couleur_triangle()
                  If triangle50_6.Left + 30 = ctrl3.Left And triangle50_6.Top = ctrl3.Top Then
                    If couleur = 1 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                      chiffrage()
                      chiffre4g = chiffreg
                      trh3 = 1
                    Else
                      triangle50_6.Top = triangle50_1.Top
                      triangle50_6.Left = triangle50_1.Left
                      triangle50_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If


      ' This is the same overlap check on even-numbered pieces, now against the position taken in
      ' pass 3.
      For h = 1 To 61
        For i = 2 To 6 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In Panel1.Controls
            If ctrl4.name = triangle4 Then
              If ctrl4.Enabled = False Then
                If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.name <> "triangle50_6" Then
                  triangle50_6.Enabled = True
                  triangle50_6.Top = triangle50_1.Top
                  triangle50_6.Left = triangle50_1.Left
                  triangle50_6.Enabled = True
                  Exit Sub
                End If
              End If
            End If
          Next
        Next
      Next

      ' Row pairings for pass 3 are the anchor's b number with chiffre1h, the left neighbour's d
      ' number with chiffre1g, and the right neighbour's g number with chiffre1d.
      If trg3 = 1 Then
        Dim calcul_seul As New calculseul
        calcul_seul.Show()
        Timer2.Enabled = True
        valide.Text = "1"

        If operation = 1 Then
          calcul_seul.chiffre1.Text = chiffre2b
          calcul_seul.chiffre2.Text = chiffre1h
          calcul_seul.signe1.Text = "+"
        ElseIf operation = 2 Then
          If chiffre2b > chiffre1h Then
            calcul_seul.chiffre1.Text = chiffre2b
            calcul_seul.chiffre2.Text = chiffre1h
          Else
            calcul_seul.chiffre1.Text = chiffre1h
            calcul_seul.chiffre2.Text = chiffre2b
          End If
          calcul_seul.signe1.Text = "-"
        ElseIf operation = 3 Then
          Randomize()
          mul = Int((2 * Rnd()) + 1)
          If mul = 1 Then
            calcul_seul.chiffre1.Text = chiffre2b
            calcul_seul.chiffre2.Text = chiffre1h
          Else
            calcul_seul.chiffre1.Text = chiffre1h
            calcul_seul.chiffre2.Text = chiffre2b
          End If
          calcul_seul.signe1.Text = "x"
        ElseIf operation = 4 Then
          If chiffre2b > chiffre1h Then
            calcul_seul.chiffre1.Text = chiffre2b
            calcul_seul.chiffre2.Text = chiffre1h
          Else
            calcul_seul.chiffre1.Text = chiffre1h
            calcul_seul.chiffre2.Text = chiffre2b
          End If
          calcul_seul.signe1.Text = ":"
        End If

        If trd3 = 1 Then
          If operation = 1 Then
            calcul_seul.chiffre3.Text = chiffre3d
            calcul_seul.chiffre4.Text = chiffre1g
            calcul_seul.signe2.Text = "+"
          ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = "x"
          ElseIf operation = 4 Then
            If chiffre3d > chiffre1g Then
              calcul_seul.chiffre3.Text = chiffre3d
              calcul_seul.chiffre4.Text = chiffre1g
            Else
              calcul_seul.chiffre3.Text = chiffre1g
              calcul_seul.chiffre4.Text = chiffre3d
            End If
            calcul_seul.signe2.Text = ":"
          End If
        End If
        ' Row 3 here uses chiffre4g from the right-hand neighbour, paired with chiffre1d.
        If trh3 = 1 Then

          If operation = 1 Then
            calcul_seul.chiffre5.Text = chiffre4g
            calcul_seul.chiffre6.Text = chiffre1d
            calcul_seul.signe3.Text = "+"
          ElseIf operation = 2 Then
            If chiffre4g > chiffre1d Then
              calcul_seul.chiffre5.Text = chiffre4g
              calcul_seul.chiffre6.Text = chiffre1d
            Else
              calcul_seul.chiffre5.Text = chiffre1d
              calcul_seul.chiffre6.Text = chiffre4g
            End If
            calcul_seul.signe3.Text = "-"
          ElseIf operation = 3 Then
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
              calcul_seul.chiffre5.Text = chiffre4g
              calcul_seul.chiffre6.Text = chiffre1d
            Else
              calcul_seul.chiffre5.Text = chiffre1d
              calcul_seul.chiffre6.Text = chiffre4g
            End If
            calcul_seul.signe3.Text = "x"
          ElseIf operation = 4 Then
            If chiffre4g > chiffre1d Then
              calcul_seul.chiffre5.Text = chiffre4g
              calcul_seul.chiffre6.Text = chiffre1d
            Else
              calcul_seul.chiffre5.Text = chiffre1d
              calcul_seul.chiffre6.Text = chiffre4g
            End If
            calcul_seul.signe3.Text = ":"
          End If
        End If
        If trd3 = 0 Then
          calcul_seul.chiffre3.Text = "/"
          calcul_seul.chiffre4.Text = "/"
          calcul_seul.resultat2.Text = "/"
          calcul_seul.resultat2.Enabled = False
        End If
        If trh3 = 0 Then
          calcul_seul.chiffre5.Text = "/"
          calcul_seul.chiffre6.Text = "/"
          calcul_seul.resultat3.Text = "/"
          calcul_seul.resultat3.Enabled = False
        End If
        If trd3 = 0 And trh3 = 0 Then
          calcul_seul.total.Text = "/"
          calcul_seul.total.Enabled = False
        End If
        ' The multiple labels follow the same rule as in the other passes: m1 and m2 always, and
        ' m3 to m6 only for filled rows.
        If chiffremultiple = 1 Then
          calcul_seul.m1.Text = nombrechiffre & " x"
          calcul_seul.m2.Text = nombrechiffre & " x"
          If trd3 = 1 Then
            calcul_seul.m3.Text = nombrechiffre & " x"
            calcul_seul.m4.Text = nombrechiffre & " x"
          End If
          If trh3 = 1 Then
            calcul_seul.m5.Text = nombrechiffre & " x"
            calcul_seul.m6.Text = nombrechiffre & " x"
          End If

        End If
      End If
    End If

    ' No pass anchored the piece, either because nothing placed was within ten units or because
    ' the drop was too low, so it goes back to triangle50_1's position.
    If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
      triangle50_6.Top = triangle50_1.Top
      triangle50_6.Left = triangle50_1.Left
    End If

    ' The counter rises once per accepted drop, whichever pass anchored it; rejected and
    ' overlapping drops have already left through Exit Sub.
    If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
      compteurtriangle = compteurtriangle + 1
      compteur.Text = compteurtriangle
    End If
  End Sub

End Class
