' Handles the release of the draggable tile triangle55_6 on Panel1. A right click swaps it for
' triangle55_1, and any other release tries to snap the tile next to, or below, a tile that is
' already placed. Three passes run in a fixed order: left edge, then right edge, then from above,
' and each later pass runs only when the earlier ones found no snap. After a snap, the pass looks
' for more placed neighbours, reading numbers for them through chiffrage, and fills a new
' calculseul form with number pairs and the operator chosen by operation. A colour mismatch, an
' overlap or no snap at all sends the tile back to triangle55_1's position, while a kept snap
' increases compteurtriangle.
Partial Public Class jeua2
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Every test below compares triangle55_6's current Top and Left with other controls, so the
   ''' outcome depends entirely on where the drag left the tile when the button was released.
   ''' </summary>
   Private Sub triangle55_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_6.MouseUpEvent

      ' Button 2 is the right button. It hides this tile and brings triangle55_1 to the front, and
      ' the snap checks below do not run afterwards.
      If e.button = 2 Then
         triangle55_6.Visible = False
         triangle55_1.Visible = True
         triangle55_1.BringToFront()
         Exit Sub
      End If

      ' Only a left-button release clears _mouseDown; a release of any other button that is not
      ' the right one still runs all the snap checks below and leaves _mouseDown as it was.
      If (e.button = 1) Then
         _mouseDown = False
      End If

      ' Flags for the three passes: suffix 1 is the left-edge pass, 2 the right-edge pass and 3
      ' the top pass. In each pass g marks the snap itself, and d and h mark the two extra
      ' neighbours. They are cleared on every release so the result sections only react to this
      ' drop.
      trg1 = 0
      trd1 = 0
      trh1 = 0
      trg2 = 0
      trd2 = 0
      trh2 = 0
      trg3 = 0
      trd3 = 0
      trh3 = 0

      '____________________________________Accroche a gauche des carres____________________________________________________
      chiffre1g = 1
      ' Together with chiffre1g = 1 just above, these are this tile's fixed numbers: 1 is paired
      ' with a neighbour touching its left edge, 5 with one touching its right edge and 8 with one
      ' directly above it.
      chiffre1d = 5
      chiffre1h = 8


      ' Left-edge pass: it builds the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and
      ' 5 and finds each by Name in Panel1.Controls, so a name with no control is simply skipped.
      ' The loops do not stop at a match, so every candidate is tested.
      For a = 1 To 61
         For b = 1 To 5 Step 2
            ' Mid(triangle, 9, 12) drops the eight-letter prefix, so for triangle12_3 it yields
            ' 12_3 and the colour key built below becomes coul12_3d; the last letter picks which
            ' side of that tile is read.
            triangle = "triangle" & a & "_" & b

            For Each ctrl In Panel1.Controls
               If ctrl.Name = triangle Then
                  ' Only disabled controls count as placed, and this handler marks its own tile
                  ' that way when it snaps. The second test refuses any snap unless the tile's Top
                  ' is more than one triangle1_1 height above socle1's Top.
                  If ctrl.Enabled = False And triangle55_6.Top < socle1.Top - triangle1_1.Height Then
                     ' couleur_triangle is called after couleur1 is set and its answer is read
                     ' from couleur, so couleur1 must be assigned before each call.
                     couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                     Call couleur_triangle()
                     ' Accepts the drop when the tile lies within 10 pixels, in both directions,
                     ' of the spot 30 pixels right of ctrl at the same Top. Example: ctrl at Left
                     ' 200 and Top 100, drop at Left 236 and Top 95 gives 236 - 230 = 6 and 95 -
                     ' 100 = -5, both in range, so the tile snaps to Left 230, Top 100.
                     If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left + 30) <= 10 And triangle55_6.Left - (ctrl.Left + 30) >= -10 Then
                        ' This side accepts couleur 1 to 4; any other value sends the tile home
                        ' and ends the handler at once, so nothing below runs.
                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'ok
                           chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                           ' chiffrage is fed the same key through chiffre and the value is then
                           ' taken from chiffred and kept in chiffre2d for the first row of the
                           ' result form.
                           Call chiffrage()
                           chiffre2d = chiffred
                           'accroche par le centre
                           triangle55_6.Top = ctrl.Top
                           ' The tile is set exactly onto the snap spot and disabled. This makes
                           ' it count as placed for later drops, and it gives the exact
                           ' coordinates that the neighbour checks below compare with plain
                           ' equality.
                           triangle55_6.Left = ctrl.Left + 30
                           triangle55_6.Enabled = False
                           trg1 = 1
                        Else
                           ' Home is wherever triangle55_1 currently is, read at the moment of
                           ' rejection.
                           Me.triangle55_6.Top = triangle55_1.Top
                           Me.triangle55_6.Left = triangle55_1.Left
                           Exit Sub
                        End If
                     End If
                  End If
               End If
            Next
         Next
      Next

      ' Right-neighbour check after a left snap: a placed tile sitting exactly 30 pixels further
      ' right at the same Top must show couleur 2 or 4 on its g side. Its number goes to chiffre3g
      ' and is paired with this tile's 5.
      If trg1 = 1 Then
         'Accroche a gauche mais le triangle de droite est la
         For c = 1 To 61
            For d = 1 To 5 Step 2
               triangle2 = "triangle" & c & "_" & d

               For Each ctrl2 In Panel1.Controls
                  If ctrl2.Name = triangle2 Then
                     If ctrl2.Enabled = False Then
                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                        Call couleur_triangle()
                        ' Exact equality works because snapped tiles sit on snap spots rather than
                        ' at free drop points; a tile snapped to Left 230 matches a neighbour at
                        ' Left 260 and no other.
                        If triangle55_6.Left + 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                           If couleur = 2 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                              Call chiffrage()
                              chiffre3g = chiffreg
                              trd1 = 1
                           Else
                              Me.triangle55_6.Top = triangle55_1.Top
                              Me.triangle55_6.Left = triangle55_1.Left
                              ' Re-enabling undoes the disable made at the snap, so the tile can
                              ' be dragged again from its home position.
                              Me.triangle55_6.Enabled = True
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next
      End If

      ' Upper-neighbour check: a placed tile exactly 53 pixels higher at the same Left must show
      ' couleur 3 or 4 on its b side. Its number goes to chiffre4b and is paired with this tile's
      ' 8.
      If trg1 = 1 Then
         'Accroche a gauche mais le triangle bas est la
         For f = 1 To 61
            For g = 1 To 5 Step 2
               triangle3 = "triangle" & f & "_" & g

               For Each ctrl3 In Panel1.Controls
                  If ctrl3.Name = triangle3 Then
                     If ctrl3.Enabled = False Then
                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                        Call couleur_triangle()
                        ' Example: a tile snapped at Top 160 matches a placed tile at Top 107 with
                        ' the same Left.
                        If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                           If couleur = 3 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                              Call chiffrage()
                              chiffre4b = chiffreb
                              trh1 = 1
                           Else
                              Me.triangle55_6.Top = triangle55_1.Top
                              Me.triangle55_6.Left = triangle55_1.Left
                              Me.triangle55_6.Enabled = True
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next
      End If

      '________________________________Revenir sur le triangle si aucun carre est dispo___________________________________

      For h = 1 To 61
         ' Overlap test against tiles with even suffixes 2, 4 and 6. If any disabled one sits at
         ' exactly the same Top and Left as this tile, the drop is undone and the handler ends. It
         ' runs whether or not the left pass snapped, and the name test stops the tile from
         ' matching itself.
         For i = 2 To 6 Step 2
            triangle4 = "triangle" & h & "_" & i

            For Each ctrl4 In Panel1.Controls
               If ctrl4.Name = triangle4 Then
                  If ctrl4.Enabled = False Then
                     If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                        ' The tile is re-enabled so it can be picked up again after being sent
                        ' home, even if it had just been disabled by a snap.
                        triangle55_6.Enabled = True
                        Me.triangle55_6.Top = triangle55_1.Top
                        Me.triangle55_6.Left = triangle55_1.Left
                        triangle55_6.Enabled = True
                        Exit Sub
                     End If
                  End If
               End If
            Next
         Next
      Next

      '____________________________________RESULTAT__________________________________________________________________
      If trg1 = 1 Then
         ' A new calculseul form is created and shown for this snap before its fields are filled.
         ' The first row pairs the snapped tile's d number with this tile's 1.
         Dim calcul As New calculseul
         calcul.Show()

         'Operation 1
         If operation = 1 Then
            calcul.chiffre1.Text = chiffre2d
            calcul.chiffre2.Text = chiffre1g
            calcul.signe1.Text = "+"

            'Operation 2
         ElseIf operation = 2 Then
            ' For subtraction the larger number goes first, so the shown difference is never
            ' negative: 3 and 1 give 3 - 1, and 0 and 1 give 1 - 0. Equal numbers fall to Else,
            ' which produces the same text either way.
            If chiffre2d > chiffre1g Then
               calcul.chiffre1.Text = chiffre2d
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = "-"

            'Operation 3
         ElseIf operation = 3 Then
            ' Randomize reseeds the generator from the system timer before the order of the
            ' factors is drawn.
            Randomize()
            ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in [1,
            ' 3) and Int gives 1 or 2. With 1 the neighbour's number comes first; with 2 this
            ' tile's number comes first.
            mul = Int(2 * Rnd() + 1)
            If mul = 1 Then
               calcul.chiffre1.Text = chiffre2d
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = "x"

            'Operation 4
         ElseIf operation = 4 Then
            ' Division orders its operands the same way as subtraction, larger number first.
            If chiffre2d > chiffre1g Then
               calcul.chiffre1.Text = chiffre2d
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = ":"
         End If

         ' The second row is filled only when a right neighbour was accepted: its g number in
         ' chiffre3g against this tile's 5, ordered by the same rules as the first row.
         If trd1 = 1 Then
            'Operation 1
            If operation = 1 Then
               calcul.chiffre3.Text = chiffre3g
               calcul.chiffre4.Text = chiffre1d
               calcul.signe2.Text = "+"

               'Operation 2
            ElseIf operation = 2 Then
               If chiffre3g > chiffre1d Then
                  calcul.chiffre3.Text = chiffre3g
                  calcul.chiffre4.Text = chiffre1d
               Else
                  calcul.chiffre3.Text = chiffre1d
                  calcul.chiffre4.Text = chiffre3g
               End If
               calcul.signe2.Text = "-"

               'Operation 3
            ElseIf operation = 3 Then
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

               'Operation 4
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

         ' The third row is filled only when an upper neighbour was accepted: its b number in
         ' chiffre4b against this tile's 8.
         If trh1 = 1 Then
            'Operation 1
            If operation = 1 Then
               calcul.chiffre5.Text = chiffre4b
               calcul.chiffre6.Text = chiffre1h
               calcul.signe3.Text = "+"

               'Operation 2
            ElseIf operation = 2 Then
               If chiffre4b > chiffre1h Then
                  calcul.chiffre5.Text = chiffre4b
                  calcul.chiffre6.Text = chiffre1h
               Else
                  calcul.chiffre5.Text = chiffre1h
                  calcul.chiffre6.Text = chiffre4b
               End If
               calcul.signe3.Text = "-"

               'Operation 3
            ElseIf operation = 3 Then
               Randomize()
               mul = Int(2 * Rnd() + 1)
               If mul = 1 Then
                  calcul.chiffre5.Text = chiffre4b
                  calcul.chiffre6.Text = chiffre1h
               Else
                  calcul.chiffre5.Text = chiffre1h
                  calcul.chiffre6.Text = chiffre4b
               End If
               calcul.signe3.Text = "x"

               'Operation 4
            ElseIf operation = 4 Then
               If chiffre4b > chiffre1h Then
                  calcul.chiffre5.Text = chiffre4b
                  calcul.chiffre6.Text = chiffre1h
               Else
                  calcul.chiffre5.Text = chiffre1h
                  calcul.chiffre6.Text = chiffre4b
               End If
               calcul.signe3.Text = ":"
            End If
         End If

         ' A row with no neighbour shows / in both numbers and in its answer box, and that box is
         ' disabled, so the form can still be used with only the rows that exist.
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
         ' When neither extra row exists, only the first row is in use, so the total box is also
         ' marked / and disabled.
         If trd1 = 0 And trh1 = 0 Then
            calcul.total.Text = "/"
            calcul.total.Enabled = False
         End If

         'en cas de chiffre multiple
         If chiffremultiple = 1 Then
            ' With chiffremultiple at 1, every row in use gets nombrechiffre followed by x as a
            ' prefix on both labels; for nombrechiffre 3 each label reads 3 x.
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

      '//////////////////////////////////////////////////Accroche a droite /////////////////////////////////////////////

      '____________________________________________Accroche a droite des carres_____________________________________________
      If trg1 = 0 Then
         ' Right-edge pass, reached only when the left pass found no snap. It mirrors the left
         ' pass but aims at the spot 30 pixels left of a placed tile and reads that tile's g side.
         For a = 1 To 61
            For b = 1 To 5 Step 2
               triangle = "triangle" & a & "_" & b

               For Each ctrl In Panel1.Controls
                  If ctrl.Name = triangle Then
                     If ctrl.Enabled = False And triangle55_6.Top < socle1.Top - triangle1_1.Height Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                        Call couleur_triangle()
                        ' Example: ctrl at Left 200 gives a target Left of 170, so a drop at Left
                        ' 164 is off by -6 and snaps to 170.
                        If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left - 30) <= 10 And triangle55_6.Left - (ctrl.Left - 30) >= -10 Then
                           ' On the g side only couleur 2 or 4 is accepted, which is narrower than
                           ' the d side tested in the left pass.
                           If couleur = 2 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                              Call chiffrage()
                              chiffre2g = chiffreg
                              'accroche par le centre
                              triangle55_6.Top = ctrl.Top
                              triangle55_6.Left = ctrl.Left - 30
                              triangle55_6.Enabled = False
                              trg2 = 1
                              ' gauche is set to 1 only on this right-edge snap.
                              gauche = 1
                           Else
                              Me.triangle55_6.Top = triangle55_1.Top
                              Me.triangle55_6.Left = triangle55_1.Left
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next

         ' Left-neighbour check: a placed tile exactly 30 pixels to the left at the same Top is
         ' read on its d side, which accepts couleur 1 to 4. Its number in chiffre3d is paired
         ' with this tile's 1.
         If trg2 = 1 Then
            'Accroche a droite mais le triangle de droite est la
            For c = 1 To 61
               For d = 1 To 5 Step 2
                  triangle2 = "triangle" & c & "_" & d

                  For Each ctrl2 In Panel1.Controls
                     If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                           couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                           Call couleur_triangle()
                           If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                              If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'ok
                                 chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                 Call chiffrage()
                                 chiffre3d = chiffred
                                 trd2 = 1
                              Else
                                 Me.triangle55_6.Top = triangle55_1.Top
                                 Me.triangle55_6.Left = triangle55_1.Left
                                 Me.triangle55_6.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         ' Upper-neighbour check, identical to the one in the left pass; it fills chiffre4b and
         ' trh2.
         If trg2 = 1 Then
            'Accroche a droite mais le triangle bas est la
            For f = 1 To 61
               For g = 1 To 5 Step 2
                  triangle3 = "triangle" & f & "_" & g

                  For Each ctrl3 In Panel1.Controls
                     If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                           couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                           Call couleur_triangle()
                           If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                              If couleur = 3 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                 Call chiffrage()
                                 chiffre4b = chiffreb
                                 trh2 = 1
                              Else
                                 Me.triangle55_6.Top = triangle55_1.Top
                                 Me.triangle55_6.Left = triangle55_1.Left
                                 Me.triangle55_6.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         'Revenir sur le triangle si aucun carre est dispo____________________________________________________________
         For h = 1 To 61
            ' The same overlap test as after the left pass, here run only when the left pass did
            ' not snap.
            For i = 2 To 6 Step 2
               triangle4 = "triangle" & h & "_" & i

               For Each ctrl4 In Panel1.Controls
                  If ctrl4.Name = triangle4 Then
                     If ctrl4.Enabled = False Then
                        If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                           triangle55_6.Enabled = True
                           Me.triangle55_6.Top = triangle55_1.Top
                           Me.triangle55_6.Left = triangle55_1.Left
                           triangle55_6.Enabled = True
                           Exit Sub
                        End If
                     End If
                  End If
               Next
            Next
         Next

         '____________________________________RESULTAT__________________________________________________________________
         If trg2 = 1 Then
            ' The first row pairs the snapped tile's g number in chiffre2g with this tile's 5. The
            ' operators follow the same ordering and random rules as in the left pass.
            Dim calcul As New calculseul
            calcul.Show()

            'Operation 1
            If operation = 1 Then
               calcul.chiffre1.Text = chiffre2g
               calcul.chiffre2.Text = chiffre1d
               calcul.signe1.Text = "+"

               'Operation 2
            ElseIf operation = 2 Then
               If chiffre2g > chiffre1d Then
                  calcul.chiffre1.Text = chiffre2g
                  calcul.chiffre2.Text = chiffre1d
               Else
                  calcul.chiffre1.Text = chiffre1d
                  calcul.chiffre2.Text = chiffre2g
               End If
               calcul.signe1.Text = "-"

               'Operation 3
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

               'Operation 4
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

            ' Second row: the left neighbour's d number in chiffre3d against this tile's 1.
            If trd2 = 1 Then
               'Operation 1
               If operation = 1 Then
                  calcul.chiffre3.Text = chiffre3d
                  calcul.chiffre4.Text = chiffre1g
                  calcul.signe2.Text = "+"

                  'Operation 2
               ElseIf operation = 2 Then
                  If chiffre3d > chiffre1g Then
                     calcul.chiffre3.Text = chiffre3d
                     calcul.chiffre4.Text = chiffre1g
                  Else
                     calcul.chiffre3.Text = chiffre1g
                     calcul.chiffre4.Text = chiffre3d
                  End If
                  calcul.signe2.Text = "-"

                  'Operation 3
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

                  'Operation 4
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

            ' Third row: the upper neighbour's number in chiffre4b against this tile's 8, exactly
            ' as in the left pass.
            If trh2 = 1 Then
               'Operation 1
               If operation = 1 Then
                  calcul.chiffre5.Text = chiffre4b
                  calcul.chiffre6.Text = chiffre1h
                  calcul.signe3.Text = "+"

                  'Operation 2
               ElseIf operation = 2 Then
                  If chiffre4b > chiffre1h Then
                     calcul.chiffre5.Text = chiffre4b
                     calcul.chiffre6.Text = chiffre1h
                  Else
                     calcul.chiffre5.Text = chiffre1h
                     calcul.chiffre6.Text = chiffre4b
                  End If
                  calcul.signe3.Text = "-"

                  'Operation 3
               ElseIf operation = 3 Then
                  Randomize()
                  mul = Int(2 * Rnd() + 1)
                  If mul = 1 Then
                     calcul.chiffre5.Text = chiffre4b
                     calcul.chiffre6.Text = chiffre1h
                  Else
                     calcul.chiffre5.Text = chiffre1h
                     calcul.chiffre6.Text = chiffre4b
                  End If
                  calcul.signe3.Text = "x"

                  'Operation 4
               ElseIf operation = 4 Then
                  If chiffre4b > chiffre1h Then
                     calcul.chiffre5.Text = chiffre4b
                     calcul.chiffre6.Text = chiffre1h
                  Else
                     calcul.chiffre5.Text = chiffre1h
                     calcul.chiffre6.Text = chiffre4b
                  End If
                  calcul.signe3.Text = ":"
               End If
            End If

            ' Missing rows are marked / and disabled the same way as in the left pass.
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

            'en cas de chiffre multiple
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

      '-------------------------------------------------------- par le haut ---------------------------------------------------
      '____________________________________Accroche par le haut____________________________________________________
      If trg1 = 0 And trg2 = 0 Then
         ' Top pass, reached only when neither edge pass snapped. The target is 53 pixels below a
         ' placed tile at the same Left, and that tile's b side must show couleur 3 or 4.
         For a = 1 To 61
            For b = 1 To 5 Step 2
               triangle = "triangle" & a & "_" & b

               For Each ctrl In Panel1.Controls
                  If ctrl.Name = triangle Then
                     If ctrl.Enabled = False And triangle55_6.Top < socle1.Top - triangle1_1.Height Then
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                        Call couleur_triangle()
                        ' Example: ctrl at Top 100 gives a target of 153, and a drop at Top 160
                        ' gives 160 - 100 - 53 = 7, inside the 10-pixel window, so the tile snaps
                        ' to Top 153.
                        If triangle55_6.Top - ctrl.Top - 53 <= 10 And triangle55_6.Top - ctrl.Top - 53 >= -10 And triangle55_6.Left - ctrl.Left <= 10 And triangle55_6.Left - ctrl.Left >= -10 Then
                           If couleur = 3 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                              Call chiffrage()
                              chiffre2b = chiffreb
                              'accroche par le centre
                              triangle55_6.Top = ctrl.Top + 53
                              triangle55_6.Left = ctrl.Left
                              triangle55_6.Enabled = False
                              trg3 = 1
                           Else
                              Me.triangle55_6.Top = triangle55_1.Top
                              Me.triangle55_6.Left = triangle55_1.Left
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next

         ' Left-neighbour check after a top snap: a placed tile 30 pixels to the left at the same
         ' Top, read on its d side, which accepts 1 to 4. Its number in chiffre3d is paired with
         ' this tile's 1.
         If trg3 = 1 Then
            'Accroche par le haut mais le triangle droite
            For c = 1 To 61
               For d = 1 To 5 Step 2
                  triangle2 = "triangle" & c & "_" & d

                  For Each ctrl2 In Panel1.Controls
                     If ctrl2.Name = triangle2 Then
                        If ctrl2.Enabled = False Then
                           couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                           Call couleur_triangle()
                           If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                              If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'ok
                                 chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                 Call chiffrage()
                                 chiffre3d = chiffred
                                 trd3 = 1
                              Else
                                 Me.triangle55_6.Top = triangle55_1.Top
                                 Me.triangle55_6.Left = triangle55_1.Left
                                 Me.triangle55_6.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         ' Right-neighbour check after a top snap: a placed tile 30 pixels to the right at the
         ' same Top, read on its g side, which accepts only 2 or 4. Its number goes to chiffre4g
         ' and is paired with this tile's 5.
         If trg3 = 1 Then
            'Accroche par le haut mais le triangle de gauche
            For f = 1 To 61
               For g = 1 To 5 Step 2
                  triangle3 = "triangle" & f & "_" & g

                  For Each ctrl3 In Panel1.Controls
                     If ctrl3.Name = triangle3 Then
                        If ctrl3.Enabled = False Then
                           couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                           Call couleur_triangle()
                           If triangle55_6.Left + 30 = ctrl3.Left And triangle55_6.Top = ctrl3.Top Then
                              If couleur = 2 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                 Call chiffrage()
                                 chiffre4g = chiffreg
                                 trh3 = 1
                              Else
                                 Me.triangle55_6.Top = triangle55_1.Top
                                 Me.triangle55_6.Left = triangle55_1.Left
                                 Me.triangle55_6.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         '________________________________Revenir sur le triangle si aucun carre est dispo___________________________________
         For h = 1 To 61
            ' The same overlap test again, reached only when both edge passes found nothing.
            For i = 2 To 6 Step 2
               triangle4 = "triangle" & h & "_" & i

               For Each ctrl4 In Panel1.Controls
                  If ctrl4.Name = triangle4 Then
                     If ctrl4.Enabled = False Then
                        If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                           triangle55_6.Enabled = True
                           Me.triangle55_6.Top = triangle55_1.Top
                           Me.triangle55_6.Left = triangle55_1.Left
                           triangle55_6.Enabled = True
                           Exit Sub
                        End If
                     End If
                  End If
               Next
            Next
         Next

         '____________________________________RESULTAT__________________________________________________________________
         If trg3 = 1 Then
            ' The first row pairs the upper tile's b number in chiffre2b with this tile's 8.
            Dim calcul As New calculseul
            calcul.Show()

            'Operation 1
            If operation = 1 Then
               calcul.chiffre1.Text = chiffre2b
               calcul.chiffre2.Text = chiffre1h
               calcul.signe1.Text = "+"

               'Operation 2
            ElseIf operation = 2 Then
               If chiffre2b > chiffre1h Then
                  calcul.chiffre1.Text = chiffre2b
                  calcul.chiffre2.Text = chiffre1h
               Else
                  calcul.chiffre1.Text = chiffre1h
                  calcul.chiffre2.Text = chiffre2b
               End If
               calcul.signe1.Text = "-"

               'Operation 3
            ElseIf operation = 3 Then
               Randomize()
               mul = Int(2 * Rnd() + 1)
               If mul = 1 Then
                  calcul.chiffre1.Text = chiffre2b
                  calcul.chiffre2.Text = chiffre1h
               Else
                  calcul.chiffre1.Text = chiffre1h
                  calcul.chiffre2.Text = chiffre2b
               End If
               calcul.signe1.Text = "x"

               'Operation 4
            ElseIf operation = 4 Then
               If chiffre2b > chiffre1h Then
                  calcul.chiffre1.Text = chiffre2b
                  calcul.chiffre2.Text = chiffre1h
               Else
                  calcul.chiffre1.Text = chiffre1h
                  calcul.chiffre2.Text = chiffre2b
               End If
               calcul.signe1.Text = ":"
            End If

            ' Second row: the left neighbour's d number against this tile's 1.
            If trd3 = 1 Then
               'Operation 1
               If operation = 1 Then
                  calcul.chiffre3.Text = chiffre3d
                  calcul.chiffre4.Text = chiffre1g
                  calcul.signe2.Text = "+"

                  'Operation 2
               ElseIf operation = 2 Then
                  If chiffre3d > chiffre1g Then
                     calcul.chiffre3.Text = chiffre3d
                     calcul.chiffre4.Text = chiffre1g
                  Else
                     calcul.chiffre3.Text = chiffre1g
                     calcul.chiffre4.Text = chiffre3d
                  End If
                  calcul.signe2.Text = "-"

                  'Operation 3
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

                  'Operation 4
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

            ' Third row: the right neighbour's g number against this tile's 5. In this pass the h
            ' flag therefore stands for a side neighbour, not one above.
            If trh3 = 1 Then
               'Operation 1
               If operation = 1 Then
                  calcul.chiffre5.Text = chiffre4g
                  calcul.chiffre6.Text = chiffre1d
                  calcul.signe3.Text = "+"

                  'Operation 2
               ElseIf operation = 2 Then
                  If chiffre4g > chiffre1d Then
                     calcul.chiffre5.Text = chiffre4g
                     calcul.chiffre6.Text = chiffre1d
                  Else
                     calcul.chiffre5.Text = chiffre1d
                     calcul.chiffre6.Text = chiffre4g
                  End If
                  calcul.signe3.Text = "-"

                  'Operation 3
               ElseIf operation = 3 Then
                  Randomize()
                  mul = Int(2 * Rnd() + 1)
                  If mul = 1 Then
                     calcul.chiffre5.Text = chiffre4g
                     calcul.chiffre6.Text = chiffre1d
                  Else
                     calcul.chiffre5.Text = chiffre1d
                     calcul.chiffre6.Text = chiffre4g
                  End If
                  calcul.signe3.Text = "x"

                  'Operation 4
               ElseIf operation = 4 Then
                  If chiffre4g > chiffre1d Then
                     calcul.chiffre5.Text = chiffre4g
                     calcul.chiffre6.Text = chiffre1d
                  Else
                     calcul.chiffre5.Text = chiffre1d
                     calcul.chiffre6.Text = chiffre4g
                  End If
                  calcul.signe3.Text = ":"
               End If
            End If

            ' Missing rows are marked / and disabled as in the other passes.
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

            'en cas de chiffre multiple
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

      ' No pass snapped, so the tile returns to triangle55_1's position. It stays enabled, because
      ' only a snap disables it.
      If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
         Me.triangle55_6.Top = triangle55_1.Top
         Me.triangle55_6.Left = triangle55_1.Left
      End If

      If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
         ' Every rejection returns early, so a set flag here means the snap was kept. The counter
         ' goes up by one, for example from 4 to 5, and compteur shows the new value.
         compteurtriangle = compteurtriangle + 1
         compteur.Text = compteurtriangle
      End If

   End Sub

End Class
