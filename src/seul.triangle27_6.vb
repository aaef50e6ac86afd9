' Handles the release of the draggable piece triangle27_6 on panel1 by trying to snap it against
' pieces already placed there, which are disabled controls named "triangle" row "_" column. Three
' placement attempts run in order: against a left neighbour, against a right neighbour, then under
' a piece above. Each later attempt runs only if the earlier ones matched nothing. After each
' neighbour's colour test passes, that neighbour's number is read, the position is checked so it
' does not overlap an even-numbered placed piece, and a calculseul form opens. That form gets one
' to three operations pairing neighbour numbers with this piece's own side values.
Partial Public Class seul
  Inherits System.Windows.Forms.Form

  'déplacement triangle 27_6
  Private Sub triangle27_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_6.MouseUpEvent
    ' The right button swaps this piece for triangle27_1 and brings that one to the front. The
    ' placement checks below do not run after a right release.
    If e.button = 2 Then
      triangle27_6.Visible = False
      triangle27_1.Visible = True
      triangle27_1.BringToFront()
      Exit Sub
    End If
    ' A left release ends the drag; the placement logic below then runs for any button other than
    ' 2, not only button 1.
    If e.button = 1 Then
      _mouseDown = False
    End If
    ' All nine match flags start at 0 on every release. The final return-to-start and counter
    ' steps read them, so a value left over from a previous drop must not survive.
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0
    ' Fixed numbers for this piece's three sides. Each is paired with the number read from
    ' whichever neighbour touches that side, e.g. chiffre1g with a left neighbour's chiffre2d.
    chiffre1g = 5
    chiffre1d = 7
    chiffre1h = 4

    'triangleà gauche
    For a = 1 To 61 Step 1 'les lignes
      ' Only odd columns 1, 3 and 5 of rows 1 to 61 are searched, so 183 candidate names are built
      ' and each is looked up by scanning every control in panel1.
      For b = 1 To 5 Step 2
        ' For a = 3 and b = 5 this builds "triangle3_5".
        triangle = "triangle" & a & "_" & b
        For Each ctrl In panel1.Controls
          If ctrl.Name = triangle Then
            ' Only disabled controls count, since a piece becomes disabled once it has snapped.
            ' The dragged piece must also be held higher than one triangle1_1 height above
            ' socle1's top, so a drop too low matches nothing here.
            If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
              ' Mid from position 9 keeps what follows "triangle", so "triangle3_5" gives
              ' "coul3_5d". The suffix names the side of the neighbour that is being tested.
              couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
              ' The outcome is read back from couleur. couleur1 must therefore be set just before
              ' each call, or the test would use the previous neighbour's side.
              couleur_triangle()
              ' Checks that the piece sits within 10 pixels, on both axes, of the spot 30 pixels
              ' right of the candidate. Example: ctrl.Left 100, piece Left 125 gives 125 - 130 =
              ' -5, which matches; Left 145 gives 15, which does not.
              If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left + 30) <= 10 And triangle27_6.Left - (ctrl.Left + 30) >= -10 Then
                ' Only colour 2 or 4 on the neighbour's "d" side accepts the piece; any other
                ' colour sends it back.
                If couleur = 2 Or couleur = 4 Then
                  chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                  chiffrage()
                  chiffre2d = chiffred
                  ' The snap is exact, so the later neighbour tests can compare positions with =
                  ' instead of a tolerance.
                  triangle27_6.Top = ctrl.Top
                  triangle27_6.Left = ctrl.Left + 30
                  ' Disabling marks the piece as placed, which is what every search, including
                  ' this one, treats as an occupied spot.
                  triangle27_6.Enabled = False
                  trg1 = 1
                Else
                  ' A colour mismatch returns the piece to triangle27_1's position and stops here.
                  ' No form opens and the counter is not changed.
                  triangle27_6.Top = triangle27_1.Top
                  triangle27_6.Left = triangle27_1.Left
                  Exit Sub
                End If
              End If
            End If
          End If
        Next
      Next
    Next

    'triangle à doite

    If trg1 = 1 Then
      ' Runs only after a left snap. It looks for a second placed piece whose "g" side would face
      ' this piece's right.
      For c = 1 To 61 Step 1 'les lignes
        For d = 1 To 5 Step 2
          triangle2 = "triangle" & c & "_" & d
          For Each ctrl2 In panel1.Controls
            If ctrl2.Name = triangle2 Then
              ' Positions are now exact after the snap, so no tolerance is used. A piece exactly
              ' 30 pixels to the right counts.
              If ctrl2.Enabled = False Then
                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                couleur_triangle()
                If triangle27_6.Left + 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                  ' Colour 1 or 4 accepts. Any other colour undoes the left snap as well, moving
                  ' the piece back and re-enabling it before leaving.
                  If couleur = 1 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                    chiffrage()
                    ' Keeps the right neighbour's number for the second operation on the form.
                    chiffre3g = chiffreg
                    trd1 = 1
                  Else
                    triangle27_6.Top = triangle27_1.Top
                    triangle27_6.Left = triangle27_1.Left
                    triangle27_6.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
    End If

    ' triangle en haut

    If trg1 = 1 Then
      ' Also depends on the left snap. It looks for a placed piece exactly 53 pixels higher at the
      ' same Left, tested on its "b" side.
      For f = 1 To 61 Step 1 'les lignes
        For g = 1 To 5 Step 2
          triangle3 = "triangle" & f & "_" & g
          For Each ctrl3 In panel1.Controls
            If ctrl3.Name = triangle3 Then
              If ctrl3.Enabled = False Then
                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                couleur_triangle()
                If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                  ' Colour 3 or 4 accepts. A mismatch undoes the whole placement in the same way
                  ' as the right-side test.
                  If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                    chiffrage()
                    chiffre4b = chiffreb
                    trh1 = 1
                  Else
                    triangle27_6.Top = triangle27_1.Top
                    triangle27_6.Left = triangle27_1.Left
                    triangle27_6.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next
    End If

    'vérifiactionde l'ensemble des triangle si la pièce est couverte

    For h = 1 To 61 Step 1 'les lignes
      ' Even columns 2, 4 and 6 are checked here, which the snapping searches above never match
      ' against.
      For i = 2 To 6 Step 2
        triangle4 = "triangle" & h & "_" & i
        For Each ctrl4 In panel1.Controls
          If ctrl4.Name = triangle4 Then
            If ctrl4.Enabled = False Then
              ' triangle27_6 is itself in an even column and is now disabled, so without the name
              ' exclusion it would always find itself and be rejected. Any other placed even piece
              ' at exactly the same spot means the spot is taken.
              If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                triangle27_6.Enabled = True
                triangle27_6.Top = triangle27_1.Top
                triangle27_6.Left = triangle27_1.Left
                triangle27_6.Enabled = True
                Exit Sub
              End If
            End If
          End If
        Next
      Next
    Next

    ' Reached only if the left snap held and no colour or overlap test exited. One calculseul form
    ' opens per accepted drop.
    If trg1 = 1 Then
      Dim nouveaucalcul As New calculseul
      nouveaucalcul.Show()
      ' Timer2 and valide are set before the form's fields are filled. Both are handled by members
      ' not shown in this method.
      Timer2.Enabled = True
      valide.Text = "1"

      'signe 1
      If operation = 1 Then 'addition
        ' Addition keeps the neighbour's number first and the piece's side value second.
        nouveaucalcul.chiffre1.Text = chiffre2d
        nouveaucalcul.chiffre2.Text = chiffre1g
        nouveaucalcul.signe1.Text = "+"
      ElseIf operation = 2 Then 'soustraction 
        ' Subtraction puts the larger value first, so the difference is not negative. Example: 3
        ' and 5 show as 5 - 3. Equal values take the Else path, which puts the piece's value
        ' first.
        If chiffre2d > chiffre1g Then
          nouveaucalcul.chiffre1.Text = chiffre2d
          nouveaucalcul.chiffre2.Text = chiffre1g
        Else
          nouveaucalcul.chiffre1.Text = chiffre1g
          nouveaucalcul.chiffre2.Text = chiffre2d
        End If
        nouveaucalcul.signe1.Text = "-"
      ElseIf operation = 3 Then 'multiplication
        Randomize()
        ' Rnd is below 1, so Rnd * 2 + 1 lies from 1 up to below 3. Int then gives 1 or 2,
        ' choosing one of the two operand orders for the product at random.
        mul = Int((Rnd() * 2) + 1)
        If mul = 1 Then
          nouveaucalcul.chiffre1.Text = chiffre2d
          nouveaucalcul.chiffre2.Text = chiffre1g
        Else
          nouveaucalcul.chiffre1.Text = chiffre1g
          nouveaucalcul.chiffre2.Text = chiffre2d
        End If
        nouveaucalcul.signe1.Text = "x"
      ElseIf operation = 4 Then ' division
        ' Division uses the same larger-first order as subtraction. Nothing here checks that the
        ' division comes out whole.
        If chiffre2d > chiffre1g Then
          nouveaucalcul.chiffre1.Text = chiffre2d
          nouveaucalcul.chiffre2.Text = chiffre1g
        Else
          nouveaucalcul.chiffre1.Text = chiffre1g
          nouveaucalcul.chiffre2.Text = chiffre2d
        End If
        nouveaucalcul.signe1.Text = ":"
      End If

      'signe 2
      If trd1 = 1 Then
        ' The second operation is filled only when a right neighbour was accepted. Otherwise the
        ' "/" block below fills its fields.
        If operation = 1 Then 'addition
          nouveaucalcul.chiffre3.Text = chiffre3g
          nouveaucalcul.chiffre4.Text = chiffre1d
          nouveaucalcul.signe2.Text = "+"
        ElseIf operation = 2 Then 'soustraction
          If chiffre3g > chiffre1d Then
            nouveaucalcul.chiffre3.Text = chiffre3g
            nouveaucalcul.chiffre4.Text = chiffre1d
          Else
            nouveaucalcul.chiffre3.Text = chiffre1d
            nouveaucalcul.chiffre4.Text = chiffre3g
          End If
          nouveaucalcul.signe2.Text = "-"
        ElseIf operation = 3 Then 'multiplication
          Randomize()
          mul = Int((Rnd() * 2) + 1)
          If mul = 1 Then
            nouveaucalcul.chiffre3.Text = chiffre3g
            nouveaucalcul.chiffre4.Text = chiffre1d
          Else
            nouveaucalcul.chiffre3.Text = chiffre1d
            nouveaucalcul.chiffre4.Text = chiffre3g
          End If
          nouveaucalcul.signe2.Text = "x"
        ElseIf operation = 4 Then 'division
          If chiffre3g > chiffre1d Then
            nouveaucalcul.chiffre3.Text = chiffre3g
            nouveaucalcul.chiffre4.Text = chiffre1d
          Else
            nouveaucalcul.chiffre3.Text = chiffre1d
            nouveaucalcul.chiffre4.Text = chiffre3g
          End If
          nouveaucalcul.signe2.Text = ":"
        End If
      End If

      'signe3

      If trh1 = 1 Then
        ' The third operation comes from the piece above, using the number read in the upward
        ' search.
        If operation = 1 Then 'addition
          nouveaucalcul.chiffre5.Text = chiffre4b
          nouveaucalcul.chiffre6.Text = chiffre1h
          nouveaucalcul.signe3.Text = "+"
        ElseIf operation = 2 Then 'soustraction
          If chiffre4b > chiffre1h Then
            nouveaucalcul.chiffre5.Text = chiffre4b
            nouveaucalcul.chiffre6.Text = chiffre1h
          Else
            nouveaucalcul.chiffre5.Text = chiffre1h
            nouveaucalcul.chiffre6.Text = chiffre4b
          End If
          nouveaucalcul.signe3.Text = "-"
        ElseIf operation = 3 Then 'multiplication
          Randomize()
          mul = Int((Rnd() * 2) + 1)
          If mul = 1 Then
            nouveaucalcul.chiffre5.Text = chiffre4b
            nouveaucalcul.chiffre6.Text = chiffre1h
          Else
            nouveaucalcul.chiffre5.Text = chiffre1h
            nouveaucalcul.chiffre6.Text = chiffre4b
          End If
          nouveaucalcul.signe3.Text = "x"
        ElseIf operation = 4 Then 'division
          If chiffre4b > chiffre1h Then
            nouveaucalcul.chiffre5.Text = chiffre4b
            nouveaucalcul.chiffre6.Text = chiffre1h
          Else
            nouveaucalcul.chiffre5.Text = chiffre1h
            nouveaucalcul.chiffre6.Text = chiffre4b
          End If
          nouveaucalcul.signe3.Text = ":"
        End If
      End If

      'Signe 4

      If trd1 = 0 Then
        ' A missing neighbour shows "/" in its operands and result, and the result box is disabled
        ' so it cannot be typed into.
        nouveaucalcul.chiffre3.Text = "/"
        nouveaucalcul.chiffre4.Text = "/"
        nouveaucalcul.resultat2.Text = "/"
        nouveaucalcul.resultat2.Enabled = False
      End If

      'SIgne 5

      If trh1 = 0 Then
        nouveaucalcul.chiffre5.Text = "/"
        nouveaucalcul.chiffre6.Text = "/"
        nouveaucalcul.resultat3.Text = "/"
        nouveaucalcul.resultat3.Enabled = False
      End If

      'signe 6

      If trd1 = 0 And trh1 = 0 Then
        ' With only one operation on the form, the total box is blanked and disabled as well.
        nouveaucalcul.total.Text = "/"
        nouveaucalcul.total.Enabled = False
      End If

      'si chiffre multiple , ajout du x  s'il est = à 1 pour les address, soustraction et probleme

      If chiffremultiple = 1 Then
        ' When chiffremultiple is 1, every operand label of an operation that is shown gets
        ' nombrechiffre followed by " x". Labels of missing operations are left untouched.
        nouveaucalcul.m1.Text = nombrechiffre & " x"
        nouveaucalcul.m2.Text = nombrechiffre & " x"
        If trd1 = 1 Then
          nouveaucalcul.m3.Text = nombrechiffre & " x"
          nouveaucalcul.m4.Text = nombrechiffre & " x"
        End If
        If trh1 = 1 Then
          nouveaucalcul.m5.Text = nombrechiffre & " x"
          nouveaucalcul.m6.Text = nombrechiffre & " x"
        End If
      End If
    End If

    'triangle à droite

    If trg1 = 0 Then
      'triangleà gauche
      For a = 1 To 61 Step 1 'les lignes
        ' Second attempt, reached only when no left neighbour was accepted. It mirrors the first,
        ' snapping the piece 30 pixels left of a placed piece, whose "g" side is tested.
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In panel1.Controls
            If ctrl.Name = triangle Then
              If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                couleur_triangle()
                ' Same ±10 pixel window, centred 30 pixels to the left of the candidate instead of
                ' to the right.
                If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left - 30) <= 10 And triangle27_6.Left - (ctrl.Left - 30) >= -10 Then
                  ' Colour 1 or 4 accepts. A mismatch sends the piece back without re-enabling it,
                  ' because it had not yet been disabled.
                  If couleur = 1 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                    chiffrage()
                    chiffre2g = chiffreg
                    triangle27_6.Top = ctrl.Top
                    triangle27_6.Left = ctrl.Left - 30
                    triangle27_6.Enabled = False
                    trg2 = 1
                    ' gauche is set only on this path, recording that the piece snapped to the
                    ' left of its neighbour.
                    gauche = 1
                  Else
                    triangle27_6.Top = triangle27_1.Top
                    triangle27_6.Left = triangle27_1.Left
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next

      'triangle à droite

      If trg2 = 1 Then
        ' After snapping, a second neighbour is sought 30 pixels to the piece's left, and its "d"
        ' side is tested for colour 2 or 4.
        For c = 1 To 61 Step 1 'les lignes
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In panel1.Controls
              If ctrl2.Name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  ' Exact equality: the piece's Left minus 30 must equal the candidate's Left,
                  ' with the same Top.
                  If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                    If couleur = 2 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd2 = 1
                    Else
                      triangle27_6.Top = triangle27_1.Top
                      triangle27_6.Left = triangle27_1.Left
                      triangle27_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If


      'triangle en haut

      If trg2 = 1 Then
        ' The upward test is the same as in the first attempt: exactly 53 pixels higher, same
        ' Left, "b" side colour 3 or 4.
        For f = 1 To 61 Step 1 'les lignes
          For g = 1 To 5 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In panel1.Controls
              If ctrl3.Name = triangle3 Then
                If ctrl3.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                  couleur_triangle()
                  If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                    If couleur = 3 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                      chiffrage()
                      chiffre4b = chiffreb
                      trh2 = 1
                    Else
                      triangle27_6.Top = triangle27_1.Top
                      triangle27_6.Left = triangle27_1.Left
                      triangle27_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If

      'vérifiactionde l'ensemble des triangle si la pièce est couverte

      For h = 1 To 61 Step 1 'les lignes
        ' Same occupancy check as before. It is repeated because this attempt ends in its own
        ' form-opening block.
        For i = 2 To 6 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In panel1.Controls
            If ctrl4.Name = triangle4 Then
              If ctrl4.Enabled = False Then
                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                  triangle27_6.Enabled = True
                  triangle27_6.Top = triangle27_1.Top
                  triangle27_6.Left = triangle27_1.Left
                  triangle27_6.Enabled = True
                  Exit Sub
                End If
              End If
            End If
          Next
        Next
      Next

      ' Builds the form from this attempt's values: chiffre2g with chiffre1d, chiffre3d with
      ' chiffre1g, and chiffre4b with chiffre1h.
      If trg2 = 1 Then
        Dim nouveaucalcul As New calculseul
        nouveaucalcul.Show()
        Timer2.Enabled = True
        valide.Text = "1"

        'signe 1
        If operation = 1 Then 'addition
          nouveaucalcul.chiffre1.Text = chiffre2g
          nouveaucalcul.chiffre2.Text = chiffre1d
          nouveaucalcul.signe1.Text = "+"
        ElseIf operation = 2 Then 'soustraction 
          ' Larger-first ordering, the same as in the first attempt, applied to the pair from the
          ' right-hand snap.
          If chiffre2g > chiffre1d Then
            nouveaucalcul.chiffre1.Text = chiffre2g
            nouveaucalcul.chiffre2.Text = chiffre1d
          Else
            nouveaucalcul.chiffre1.Text = chiffre1d
            nouveaucalcul.chiffre2.Text = chiffre2g
          End If
          nouveaucalcul.signe1.Text = "-"
        ElseIf operation = 3 Then 'multiplication
          Randomize()
          mul = Int((Rnd() * 2) + 1)
          If mul = 1 Then
            nouveaucalcul.chiffre1.Text = chiffre2g
            nouveaucalcul.chiffre2.Text = chiffre1d
          Else
            nouveaucalcul.chiffre1.Text = chiffre1d
            nouveaucalcul.chiffre2.Text = chiffre2g
          End If
          nouveaucalcul.signe1.Text = "x"
        ElseIf operation = 4 Then ' division
          If chiffre2g > chiffre1d Then
            nouveaucalcul.chiffre1.Text = chiffre2g
            nouveaucalcul.chiffre2.Text = chiffre1d
          Else
            nouveaucalcul.chiffre1.Text = chiffre1d
            nouveaucalcul.chiffre2.Text = chiffre2g
          End If
          nouveaucalcul.signe1.Text = ":"
        End If

        'signe 2
        If trd2 = 1 Then
          If operation = 1 Then 'addition
            nouveaucalcul.chiffre3.Text = chiffre3d
            nouveaucalcul.chiffre4.Text = chiffre1g
            nouveaucalcul.signe2.Text = "+"
          ElseIf operation = 2 Then 'soustraction
            If chiffre3d > chiffre1g Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = "-"
          ElseIf operation = 3 Then 'multiplication
            Randomize()
            mul = Int((Rnd() * 2) + 1)
            If mul = 1 Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = "x"
          ElseIf operation = 4 Then 'division
            If chiffre3d > chiffre1g Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = ":"
          End If
        End If

        'signe3

        If trh2 = 1 Then
          If operation = 1 Then 'addition
            nouveaucalcul.chiffre5.Text = chiffre4b
            nouveaucalcul.chiffre6.Text = chiffre1h
            nouveaucalcul.signe3.Text = "+"
          ElseIf operation = 2 Then 'soustraction
            If chiffre4b > chiffre1h Then
              nouveaucalcul.chiffre5.Text = chiffre4b
              nouveaucalcul.chiffre6.Text = chiffre1h
            Else
              nouveaucalcul.chiffre5.Text = chiffre1h
              nouveaucalcul.chiffre6.Text = chiffre4b
            End If
            nouveaucalcul.signe3.Text = "-"
          ElseIf operation = 3 Then 'multiplication
            Randomize()
            mul = Int((Rnd() * 2) + 1)
            If mul = 1 Then
              nouveaucalcul.chiffre5.Text = chiffre4b
              nouveaucalcul.chiffre6.Text = chiffre1h
            Else
              nouveaucalcul.chiffre5.Text = chiffre1h
              nouveaucalcul.chiffre6.Text = chiffre4b
            End If
            nouveaucalcul.signe3.Text = "x"
          ElseIf operation = 4 Then 'division
            If chiffre4b > chiffre1h Then
              nouveaucalcul.chiffre5.Text = chiffre4b
              nouveaucalcul.chiffre6.Text = chiffre1h
            Else
              nouveaucalcul.chiffre5.Text = chiffre1h
              nouveaucalcul.chiffre6.Text = chiffre4b
            End If
            nouveaucalcul.signe3.Text = ":"
          End If
        End If

        'Signe 4

        If trd2 = 0 Then
          nouveaucalcul.chiffre3.Text = "/"
          nouveaucalcul.chiffre4.Text = "/"
          nouveaucalcul.resultat2.Text = "/"
          nouveaucalcul.resultat2.Enabled = False
        End If

        'SIgne 5

        If trh2 = 0 Then
          nouveaucalcul.chiffre5.Text = "/"
          nouveaucalcul.chiffre6.Text = "/"
          nouveaucalcul.resultat3.Text = "/"
          nouveaucalcul.resultat3.Enabled = False
        End If

        'signe 6

        If trd2 = 0 And trh2 = 0 Then
          nouveaucalcul.total.Text = "/"
          nouveaucalcul.total.Enabled = False
        End If

        'si chiffre multiple, je rajoute le x s'il vaut 1 pour les addtion, soustraction et probleme

        If chiffremultiple = 1 Then
          nouveaucalcul.m1.Text = nombrechiffre & " x"
          nouveaucalcul.m2.Text = nombrechiffre & " x"
          If trd2 = 1 Then
            nouveaucalcul.m3.Text = nombrechiffre & " x"
            nouveaucalcul.m4.Text = nombrechiffre & " x"
          End If
          If trh2 = 1 Then
            nouveaucalcul.m5.Text = nombrechiffre & " x"
            nouveaucalcul.m6.Text = nombrechiffre & " x"
          End If
        End If
      End If
    End If

    'triangle en haut à gauche

    If trg1 = 0 And trg2 = 0 Then
      'triangleà gauche
      For a = 1 To 61 Step 1 'les lignes
        ' Third attempt, run only when neither side snap succeeded. It places the piece below a
        ' placed piece.
        For b = 1 To 5 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In panel1.Controls
            If ctrl.Name = triangle Then
              If ctrl.Enabled = False And triangle27_6.Top < socle1.Top - triangle1_1.Height Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                couleur_triangle()
                ' Matches when the piece is within 10 pixels of the spot 53 pixels below the
                ' candidate, at the same Left. Example: ctrl.Top 200, piece Top 258 gives 258 -
                ' 200 - 53 = 5, which matches.
                If triangle27_6.Top - ctrl.Top - 53 <= 10 And triangle27_6.Top - ctrl.Top - 53 >= -10 And triangle27_6.Left - ctrl.Left <= 10 And triangle27_6.Left - ctrl.Left >= -10 Then
                  If couleur = 3 Or couleur = 4 Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                    chiffrage()
                    chiffre2b = chiffreb
                    ' Snaps exactly 53 pixels below the candidate, the same spacing the upward
                    ' searches above compare with.
                    triangle27_6.Top = ctrl.Top + 53
                    triangle27_6.Left = ctrl.Left
                    triangle27_6.Enabled = False
                    trg3 = 1
                  Else
                    triangle27_6.Top = triangle27_1.Top
                    triangle27_6.Left = triangle27_1.Left
                    Exit Sub
                  End If
                End If
              End If
            End If
          Next
        Next
      Next

      'triangle à droite

      If trg3 = 1 Then
        ' From the snapped spot, looks for a placed piece exactly 30 pixels to the left whose "d"
        ' side has colour 2 or 4.
        For c = 1 To 61 Step 1 'les lignes
          For d = 1 To 5 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In panel1.Controls
              If ctrl2.Name = triangle2 Then
                If ctrl2.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  ' Because the snap was exact, plain equality is enough here too.
                  If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                    If couleur = 2 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd3 = 1
                    Else
                      triangle27_6.Top = triangle27_1.Top
                      triangle27_6.Left = triangle27_1.Left
                      triangle27_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If


      'triangle en haut

      If trg3 = 1 Then
        ' Despite the heading, this search looks 30 pixels to the right at the same Top and tests
        ' that piece's "g" side. Its number goes to chiffre4g and trh3.
        For f = 1 To 61 Step 1 'les lignes
          For g = 1 To 5 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In panel1.Controls
              If ctrl3.Name = triangle3 Then
                If ctrl3.Enabled = False Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                  couleur_triangle()
                  ' Exact equality at Left + 30 and the same Top.
                  If triangle27_6.Left + 30 = ctrl3.Left And triangle27_6.Top = ctrl3.Top Then
                    If couleur = 1 Or couleur = 4 Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                      chiffrage()
                      chiffre4g = chiffreg
                      trh3 = 1
                    Else
                      triangle27_6.Top = triangle27_1.Top
                      triangle27_6.Left = triangle27_1.Left
                      triangle27_6.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If
            Next
          Next
        Next
      End If

      'vérifiactionde l'ensemble des triangle si la pièce est couverte

      For h = 1 To 61 Step 1 'les lignes
        For i = 2 To 6 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In panel1.Controls
            If ctrl4.Name = triangle4 Then
              If ctrl4.Enabled = False Then
                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then
                  triangle27_6.Enabled = True
                  triangle27_6.Top = triangle27_1.Top
                  triangle27_6.Left = triangle27_1.Left
                  triangle27_6.Enabled = True
                  Exit Sub
                End If
              End If
            End If
          Next
        Next
      Next

      ' Form for this attempt: chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
      ' with chiffre1d.
      If trg3 = 1 Then
        Dim nouveaucalcul As New calculseul
        nouveaucalcul.Show()
        Timer2.Enabled = True
        valide.Text = "1"

        'signe 1
        If operation = 1 Then 'addition
          ' The first operation here pairs the number from the piece above with this piece's "h"
          ' value.
          nouveaucalcul.chiffre1.Text = chiffre2b
          nouveaucalcul.chiffre2.Text = chiffre1h
          nouveaucalcul.signe1.Text = "+"
        ElseIf operation = 2 Then 'soustraction 
          If chiffre2b > chiffre1h Then
            nouveaucalcul.chiffre1.Text = chiffre2b
            nouveaucalcul.chiffre2.Text = chiffre1h
          Else
            nouveaucalcul.chiffre1.Text = chiffre1h
            nouveaucalcul.chiffre2.Text = chiffre2b
          End If
          nouveaucalcul.signe1.Text = "-"
        ElseIf operation = 3 Then 'multiplication
          Randomize()
          mul = Int((Rnd() * 2) + 1)
          If mul = 1 Then
            nouveaucalcul.chiffre1.Text = chiffre2b
            nouveaucalcul.chiffre2.Text = chiffre1h
          Else
            nouveaucalcul.chiffre1.Text = chiffre1h
            nouveaucalcul.chiffre2.Text = chiffre2b
          End If
          nouveaucalcul.signe1.Text = "x"
        ElseIf operation = 4 Then ' division
          If chiffre2b > chiffre1h Then
            nouveaucalcul.chiffre1.Text = chiffre2b
            nouveaucalcul.chiffre2.Text = chiffre1h
          Else
            nouveaucalcul.chiffre1.Text = chiffre1h
            nouveaucalcul.chiffre2.Text = chiffre2b
          End If
          nouveaucalcul.signe1.Text = ":"
        End If

        'signe 2
        If trd3 = 1 Then
          If operation = 1 Then 'addition
            ' Second operation from the left-hand neighbour found after the downward snap.
            nouveaucalcul.chiffre3.Text = chiffre3d
            nouveaucalcul.chiffre4.Text = chiffre1g
            nouveaucalcul.signe2.Text = "+"
          ElseIf operation = 2 Then 'soustraction
            If chiffre3d > chiffre1g Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = "-"
          ElseIf operation = 3 Then 'multiplication
            Randomize()
            mul = Int((Rnd() * 2) + 1)
            If mul = 1 Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = "x"
          ElseIf operation = 4 Then 'division
            If chiffre3d > chiffre1g Then
              nouveaucalcul.chiffre3.Text = chiffre3d
              nouveaucalcul.chiffre4.Text = chiffre1g
            Else
              nouveaucalcul.chiffre3.Text = chiffre1g
              nouveaucalcul.chiffre4.Text = chiffre3d
            End If
            nouveaucalcul.signe2.Text = ":"
          End If
        End If

        'signe3

        If trh3 = 1 Then
          If operation = 1 Then 'addition
            ' The third operation uses the right-hand neighbour's number against this piece's "d"
            ' value.
            nouveaucalcul.chiffre5.Text = chiffre4g
            nouveaucalcul.chiffre6.Text = chiffre1d
            nouveaucalcul.signe3.Text = "+"
          ElseIf operation = 2 Then 'soustraction
            If chiffre4g > chiffre1d Then
              nouveaucalcul.chiffre5.Text = chiffre4g
              nouveaucalcul.chiffre6.Text = chiffre1d
            Else
              nouveaucalcul.chiffre5.Text = chiffre1d
              nouveaucalcul.chiffre6.Text = chiffre4g
            End If
            nouveaucalcul.signe3.Text = "-"
          ElseIf operation = 3 Then 'multiplication
            Randomize()
            mul = Int((Rnd() * 2) + 1)
            If mul = 1 Then
              nouveaucalcul.chiffre5.Text = chiffre4g
              nouveaucalcul.chiffre6.Text = chiffre1d
            Else
              nouveaucalcul.chiffre5.Text = chiffre1d
              nouveaucalcul.chiffre6.Text = chiffre4g
            End If
            nouveaucalcul.signe3.Text = "x"
          ElseIf operation = 4 Then 'division
            If chiffre4g > chiffre1d Then
              nouveaucalcul.chiffre5.Text = chiffre4g
              nouveaucalcul.chiffre6.Text = chiffre1d
            Else
              nouveaucalcul.chiffre5.Text = chiffre1d
              nouveaucalcul.chiffre6.Text = chiffre4g
            End If
            nouveaucalcul.signe3.Text = ":"
          End If
        End If

        'Signe 4

        If trd3 = 0 Then
          ' Missing neighbours are marked with "/" in the same way as in the other two attempts.
          nouveaucalcul.chiffre3.Text = "/"
          nouveaucalcul.chiffre4.Text = "/"
          nouveaucalcul.resultat2.Text = "/"
          nouveaucalcul.resultat2.Enabled = False
        End If

        'SIgne 5

        If trh3 = 0 Then
          nouveaucalcul.chiffre5.Text = "/"
          nouveaucalcul.chiffre6.Text = "/"
          nouveaucalcul.resultat3.Text = "/"
          nouveaucalcul.resultat3.Enabled = False
        End If

        'signe 6

        If trd3 = 0 And trh3 = 0 Then
          nouveaucalcul.total.Text = "/"
          nouveaucalcul.total.Enabled = False
        End If

        'si chiffre multiple , ajout du x  s'il est = à 1 pour les address, soustraction et probleme

        If chiffremultiple = 1 Then
          ' Adds the same multiplier prefix as the other attempts, limited to the operations that
          ' exist.
          nouveaucalcul.m1.Text = nombrechiffre & " x"
          nouveaucalcul.m2.Text = nombrechiffre & " x"
          If trd3 = 1 Then
            nouveaucalcul.m3.Text = nombrechiffre & " x"
            nouveaucalcul.m4.Text = nombrechiffre & " x"
          End If
          If trh3 = 1 Then
            nouveaucalcul.m5.Text = nombrechiffre & " x"
            nouveaucalcul.m6.Text = nombrechiffre & " x"
          End If
        End If
      End If
    End If

    ' No attempt snapped, so the piece goes back to triangle27_1's position. It stays enabled
    ' because no snap disabled it.
    If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
      triangle27_6.Top = triangle27_1.Top
      triangle27_6.Left = triangle27_1.Left
    End If

    ' Counts an accepted placement and shows the new count. Every path that rejects after a snap
    ' left earlier through Exit Sub, so it does not reach this point.
    If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
      compteurtriangle = compteurtriangle + 1
      compteur.Text = compteurtriangle
    End If


  End Sub

End Class
