' Handles the mouse release on the triangle5_3 piece in the seul form. A right click swaps it for
' triangle5_4. Any other button tries to snap it beside a locked piece already on the board. Three
' placements are tried in turn: to the right of a piece, then to its left, then above it. Each is
' accepted only if the colour code that couleur_triangle leaves in couleur fits that side. Once
' the piece is anchored, exact-position scans find any further neighbours, and a colour clash or
' an occupied slot sends the piece back to triangle5_2's position. A successful placement opens a
' calculseul form filled with one to three operations, built from the neighbours' numbers (read
' through chiffrage) and this piece's fixed numbers, and then raises the placed-piece counter;
' shared fields such as couleur1, chiffre, operation and the tr flags carry state between this
' handler and those helpers.
Partial Public Class seul
   Inherits Form

   ''' <summary>
   ''' e.button carries the button code: 2 takes the swap branch, 1 clears the drag flag, and any
   ''' other value still goes through all the placement checks below.
   ''' </summary>
   Private Sub triangle5_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_3.MouseUpEvent

      ' A right click swaps in triangle5_4 and returns, so none of the placement checks below run
      ' for triangle5_3.
      If e.button = 2 Then  'accés au socle seul
         ' Only visibility and z-order change here, so triangle5_3 keeps whatever position it was
         ' released at while hidden.
         triangle5_3.Visible = False
         triangle5_4.Visible = True
         triangle5_4.BringToFront()
         Exit Sub
      End If

      If e.button = 1 Then
         ' _mouseDown is cleared only for button 1, so a release with a code other than 1 or 2
         ' leaves the flag as it was while placement still runs.
         _mouseDown = False
      End If
      ' The nine tr flags are not declared in this handler, so they keep their values from the
      ' previous drop; clearing them first stops an old match from choosing or skipping a branch.
      ' The groups ending in 1, 2 and 3 belong to the right-of, left-of and above placements
      ' below.
      trg1 = 0
      trd1 = 0
      trh1 = 0
      trg2 = 0
      trd2 = 0
      trh2 = 0
      trg3 = 0
      trd3 = 0
      trh3 = 0


      ' These three fixed numbers belong to this piece, one per side, and are set on every call
      ' before any comparison; each is paired with a neighbour's number when the calculseul rows
      ' are filled.
      chiffre1g = 7 'gauchehaut
      chiffre1d = 8 'droitebas
      chiffre1b = 6 'base

      'pos du chiffre dans la gueule
      For a = 1 To 61 Step 1
         ' Names are built from triangle1_2 up to triangle61_6 using even suffixes only, and each
         ' name is looked up by scanning Panel1's controls, so a name that does not exist simply
         ' matches nothing.
         For b = 2 To 6 Step 2
            triangle = "triangle" & a & "_" & b
            For Each ctrl In Panel1.Controls
               If ctrl.Name = triangle Then
                  'impossible d'utiliser le mouseup car il s'enclenche dès qu'il y a un tri sur le prendre1 ou prendre2
                  If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                     ' Mid from position 9 skips the eight letters of "triangle", so triangle12_4
                     ' gives couleur1 = "coul12_4d"; couleur_triangle is then called, and the test
                     ' below reads the couleur value left after that call.
                     couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : couleur_triangle()
                     ' The drop is accepted within ten pixels either way of the slot 30 pixels
                     ' right of the anchor. For an anchor at Left 200, Top 100, a drop at Left
                     ' 235, Top 95 gives differences 5 and -5 and snaps to Left 230, Top 100.
                     If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 Then
                        If triangle5_3.Left - (ctrl.Left + 30) <= 10 And triangle5_3.Left - (ctrl.Left + 30) >= -10 Then
                           ' On this side only codes 1 and 4 are accepted; any other code rejects
                           ' the drop at once, sending the piece back to triangle5_2's position
                           ' before any flag is counted.
                           If couleur = 1 Or couleur = 4 Then
                              ' chiffrage is called with chiffre built from the same suffix, and
                              ' its result is read back from chiffred and kept as chiffre2d, the
                              ' anchor's number for the first operation.
                              chiffre = "coul" & Mid(triangle, 9, 12) & "d" : chiffrage()
                              chiffre2d = chiffred
                              triangle5_3.Top = ctrl.Top
                              triangle5_3.Left = ctrl.Left + 30
                              ' Disabling the piece puts it in the same Enabled = False state that
                              ' the scans use to recognise placed pieces.
                              triangle5_3.Enabled = False
                              ' The loops keep running after a match, so any further locked piece
                              ' within ten pixels is tested against the new snapped position and
                              ' can still reject the drop.
                              trg1 = 1
                           Else
                              triangle5_3.Top = triangle5_2.Top
                              triangle5_3.Left = triangle5_2.Left
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               End If
            Next
         Next
      Next

      ' The piece now sits at an exact pixel position, so the neighbour scans compare positions
      ' with equality instead of the ten-pixel window.
      If trg1 = 1 Then
         For c = 1 To 61 Step 1
            For d = 2 To 6 Step 2
               triangle2 = "triangle" & c & "_" & d
               For Each ctrl2 In Panel1.Controls
                  If ctrl2.Name = triangle2 Then
                     If Not ctrl2.Enabled Then
                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : couleur_triangle()
                        ' A locked piece exactly 30 pixels further right on the same Top is the
                        ' side neighbour. Codes 2 or 4 on its "g" entry supply chiffre3g for the
                        ' second row; any other code undoes the placement and re-enables the
                        ' piece.
                        If triangle5_3.Left + 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                           If couleur = 2 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : chiffrage()
                              chiffre3g = chiffreg
                              trd1 = 1
                           Else
                              triangle5_3.Top = triangle5_2.Top
                              triangle5_3.Left = triangle5_2.Left
                              triangle5_3.Enabled = True
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next
      End If

      If trg1 = 1 Then
         For f = 1 To 61 Step 1
            For g = 2 To 6 Step 2
               triangle3 = "triangle" & f & "_" & g
               For Each ctrl3 In Panel1.Controls
                  If ctrl3.Name = triangle3 Then
                     If Not ctrl3.Enabled Then
                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                        ' A locked piece exactly 53 pixels lower at the same Left is the lower
                        ' neighbour. Codes 3 or 4 on its "h" entry supply chiffre4h for the third
                        ' row; a clash sends the piece back and unlocks it.
                        If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                           If couleur = 3 Or couleur = 4 Then
                              chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                              chiffre4h = chiffreh
                              trh1 = 1
                           Else
                              triangle5_3.Top = triangle5_2.Top
                              triangle5_3.Left = triangle5_2.Left
                              triangle5_3.Enabled = True
                              Exit Sub
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next
      End If

      ' Odd-suffixed names (_1, _3, _5) are checked next; if a locked one already sits at exactly
      ' triangle5_3's position, the slot is taken and the drop is undone.
      For h = 1 To 61 Step 1
         For i = 1 To 5 Step 2
            triangle4 = "triangle" & h & "_" & i
            For Each ctrl4 In Panel1.Controls
               If ctrl4.Name = triangle4 Then
                  If Not ctrl4.Enabled Then
                     ' The name test matters because triangle5_3 is itself locked now and appears
                     ' in this scan on the h = 5, i = 3 pass; without the test it would always
                     ' collide with its own position.
                     If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then 'que  il  ne soit pas sur lui même
                        triangle5_3.Enabled = True
                        triangle5_3.Top = triangle5_2.Top
                        triangle5_3.Left = triangle5_2.Left
                        triangle5_3.Enabled = True
                        Exit Sub
                     End If
                  End If
               End If
            Next
         Next
      Next

      ' Only a confirmed anchor opens the calculation window, and Timer2 is started and valide set
      ' to "1" at that same moment.
      If trg1 = 1 Then

         Dim calcul As New calculseul
         calcul.Show()
         Timer2.Enabled = True
         valide.Text = "1" 'timer

         ' Every row pairs a neighbour's number with one of this piece's fixed numbers. For
         ' addition, chiffre2d is written first as is, with no comparison against chiffre1g.
         If operation = 1 Then ' addition  car > à gauche aussi
            calcul.chiffre1.Text = chiffre2d 'car plus grand chiffre en 1er
            calcul.chiffre2.Text = chiffre1g
            calcul.signe1.Text = "+"
         ElseIf operation = 2 Then 'soustraction
            ' Subtraction puts the larger value first: with chiffre1g = 7, a chiffre2d of 9 shows
            ' 9 - 7 and a chiffre2d of 5 shows 7 - 5. Equal values take the Else branch.
            If chiffre2d > chiffre1g Then '> à gauche aussi
               calcul.chiffre1.Text = chiffre2d 'car plus grand chiffre en 1er
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = "-"
         ElseIf operation = 3 Then  'multiplication
            ' Because Rnd returns a value below 1, Int(2 * Rnd() + 1) gives only 1 or 2; for
            ' example, Rnd 0.73 gives Int(2.46) = 2, which writes chiffre1g first. Randomize
            ' reseeds from the system timer before each draw.
            Randomize()
            mul = Int((2 * Rnd()) + 1)
            If mul = 1 Then
               calcul.chiffre1.Text = chiffre2d
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = "x"
         ElseIf operation = 4 Then 'division >
            ' Division uses the same larger-first rule as subtraction, so the dividend is never
            ' the smaller of the two numbers.
            If chiffre2d > chiffre1g Then
               calcul.chiffre1.Text = chiffre2d
               calcul.chiffre2.Text = chiffre1g
            Else
               calcul.chiffre1.Text = chiffre1g
               calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = ":"
         End If

         ' The second row is filled only when the right-hand neighbour was found. It pairs
         ' chiffre3g with chiffre1d under the same ordering rules as the first row.
         If trd1 = 1 Then
            If operation = 1 Then ' addition
               calcul.chiffre3.Text = chiffre3g
               calcul.chiffre4.Text = chiffre1d
               calcul.signe2.Text = "+"
            ElseIf operation = 2 Then 'soustraction
               If chiffre3g > chiffre1d Then
                  calcul.chiffre3.Text = chiffre3g
                  calcul.chiffre4.Text = chiffre1d
               Else
                  calcul.chiffre3.Text = chiffre1d
                  calcul.chiffre4.Text = chiffre3g
               End If
               calcul.signe2.Text = "-"
            ElseIf operation = 3 Then  'multiplication
               Randomize()
               mul = Int((2 * Rnd()) + 1)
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

         ' The third row is filled only when the lower neighbour was found, and pairs chiffre4h
         ' with chiffre1b.
         If trh1 = 1 Then
            If operation = 1 Then ' addition
               calcul.chiffre5.Text = chiffre4h
               calcul.chiffre6.Text = chiffre1b
               calcul.signe3.Text = "+"
            ElseIf operation = 2 Then 'soustraction
               If chiffre4h > chiffre1b Then
                  calcul.chiffre5.Text = chiffre4h
                  calcul.chiffre6.Text = chiffre1b
               Else
                  calcul.chiffre5.Text = chiffre1b
                  calcul.chiffre6.Text = chiffre4h
               End If
               calcul.signe3.Text = "-"
            ElseIf operation = 3 Then  'multiplication
               Randomize()
               mul = Int((2 * Rnd()) + 1)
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

         ' A row with no neighbour shows "/" in both operands, and its result box is disabled so
         ' it takes no answer.
         If trd1 = 0 Then 'pas de chiffre2 r2 et t2 caché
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

         ' The total box is blanked and disabled only when both extra rows are missing; a single
         ' extra row is enough to keep it active.
         If trd1 = 0 And trh1 = 0 Then
            calcul.total.Text = "/"
            calcul.total.Enabled = False
         End If

         ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
         ' followed by " x"; for example, nombrechiffre 3 shows "3 x". Rows without a neighbour
         ' keep their labels as they were.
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

      ' The left-of placement is tried only when no right-of anchor matched. It mirrors that
      ' branch, using the slot 30 pixels left of the anchor and the anchor's "g" entry with codes
      ' 2 or 4.
      If trg1 = 0 Then

         'pos du chiffre dans la gueule
         For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
               triangle = "triangle" & a & "_" & b
               For Each ctrl In Panel1.Controls
                  If ctrl.Name = triangle Then
                     If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        'impossible d'utiliser le mouseup car il s'enclenche dès qu'il y a un tri sur le prendre1 ou prendre2
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : couleur_triangle()
                        If triangle5_3.Top - ctrl.Top <= 10 And triangle5_3.Top - ctrl.Top >= -10 Then
                           ' An anchor at Left 200 gives a slot at Left 170, so a drop at Left 178
                           ' differs by 8 and snaps to 170.
                           If triangle5_3.Left - (ctrl.Left - 30) <= 10 And triangle5_3.Left - (ctrl.Left - 30) >= -10 Then
                              If couleur = 2 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle, 9, 12) & "g" : chiffrage()
                                 chiffre2g = chiffreg
                                 triangle5_3.Top = ctrl.Top
                                 triangle5_3.Left = ctrl.Left - 30
                                 triangle5_3.Enabled = False
                                 trg2 = 1
                                 ' gauche is set to 1 only in this branch, and this handler never
                                 ' resets it.
                                 gauche = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next


         If trg2 = 1 Then
            For c = 1 To 61 Step 1
               For d = 2 To 6 Step 2
                  triangle2 = "triangle" & c & "_" & d
                  For Each ctrl2 In Panel1.Controls
                     If ctrl2.Name = triangle2 Then
                        If Not ctrl2.Enabled Then
                           couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                           ' Here the side neighbour must sit exactly 30 pixels further left and
                           ' show 1 or 4 on its "d" entry; its number becomes chiffre3d.
                           If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                              If couleur = 1 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                 chiffre3d = chiffred
                                 trd2 = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 triangle5_3.Enabled = True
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
            For f = 1 To 61 Step 1
               For g = 2 To 6 Step 2
                  triangle3 = "triangle" & f & "_" & g
                  For Each ctrl3 In Panel1.Controls
                     If ctrl3.Name = triangle3 Then
                        If Not ctrl3.Enabled Then
                           couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : couleur_triangle()
                           ' The lower-neighbour test is the same as in the right-of branch and
                           ' also fills chiffre4h, setting trh2.
                           If triangle5_3.Top + 53 = ctrl3.Top And triangle5_3.Left = ctrl3.Left Then
                              If couleur = 3 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : chiffrage()
                                 chiffre4h = chiffreh
                                 trh2 = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 triangle5_3.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         ' The same occupancy test as before, now applied to the left-of slot.
         For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
               triangle4 = "triangle" & h & "_" & i
               For Each ctrl4 In Panel1.Controls
                  If ctrl4.Name = triangle4 Then
                     If Not ctrl4.Enabled Then
                        If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then 'que  il  ne soit pas sur lui même
                           triangle5_3.Enabled = True
                           triangle5_3.Top = triangle5_2.Top
                           triangle5_3.Left = triangle5_2.Left
                           triangle5_3.Enabled = True
                           Exit Sub
                        End If
                     End If
                  End If
               Next
            Next
         Next

         If trg2 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1" 'timer

            ' In this branch the first row uses chiffre2g against chiffre1d, the second chiffre3d
            ' against chiffre1g, and the third chiffre4h against chiffre1b.
            If operation = 1 Then ' addition  car > à gauche aussi
               calcul.chiffre1.Text = chiffre2g 'car plus grand chiffre en 1er
               calcul.chiffre2.Text = chiffre1d
               calcul.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
               If chiffre2g > chiffre1d Then '> à gauche aussi
                  calcul.chiffre1.Text = chiffre2g 'car plus grand chiffre en 1er
                  calcul.chiffre2.Text = chiffre1d
               Else
                  calcul.chiffre1.Text = chiffre1d
                  calcul.chiffre2.Text = chiffre2g
               End If
               calcul.signe1.Text = "-"
            ElseIf operation = 3 Then  'multiplication
               Randomize()
               mul = Int((2 * Rnd()) + 1)
               If mul = 1 Then
                  calcul.chiffre1.Text = chiffre2g
                  calcul.chiffre2.Text = chiffre1d
               Else
                  calcul.chiffre1.Text = chiffre1d
                  calcul.chiffre2.Text = chiffre2g
               End If
               calcul.signe1.Text = "x"
            ElseIf operation = 4 Then 'division >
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
               If operation = 1 Then ' addition
                  calcul.chiffre3.Text = chiffre3d
                  calcul.chiffre4.Text = chiffre1g
                  calcul.signe2.Text = "+"
               ElseIf operation = 2 Then 'soustraction
                  If chiffre3d > chiffre1g Then
                     calcul.chiffre3.Text = chiffre3d
                     calcul.chiffre4.Text = chiffre1g
                  Else
                     calcul.chiffre3.Text = chiffre1g
                     calcul.chiffre4.Text = chiffre3d
                  End If
                  calcul.signe2.Text = "-"
               ElseIf operation = 3 Then  'multiplication
                  Randomize()
                  mul = Int((2 * Rnd()) + 1)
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
               If operation = 1 Then ' addition
                  calcul.chiffre5.Text = chiffre4h
                  calcul.chiffre6.Text = chiffre1b
                  calcul.signe3.Text = "+"
               ElseIf operation = 2 Then 'soustraction
                  If chiffre4h > chiffre1b Then
                     calcul.chiffre5.Text = chiffre4h
                     calcul.chiffre6.Text = chiffre1b
                  Else
                     calcul.chiffre5.Text = chiffre1b
                     calcul.chiffre6.Text = chiffre4h
                  End If
                  calcul.signe3.Text = "-"
               ElseIf operation = 3 Then  'multiplication
                  Randomize()
                  mul = Int((2 * Rnd()) + 1)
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

            ' Absent rows are blanked and their result boxes disabled exactly as in the right-of
            ' branch.
            If trd2 = 0 Then 'pas de chiffre2 r2 et t2 caché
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

      ' The above placement runs only when neither side placement matched. The slot is 53 pixels
      ' above the anchor at the same Left, and the anchor's "h" entry must show 3 or 4.
      If trg1 = 0 And trg2 = 0 Then

         'pos du chiffre dans la gueule
         For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
               triangle = "triangle" & a & "_" & b
               For Each ctrl In Panel1.Controls
                  If ctrl.Name = triangle Then
                     If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                        'impossible d'utiliser le mouseup car il s'enclenche dès qu'il y a un tri sur le prendre1 ou prendre2
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : couleur_triangle()
                        ' Top - ctrl.Top + 53 is the distance to ctrl.Top - 53. An anchor at Top
                        ' 300 gives a slot at 247, so a drop at Top 250 gives 3, falls within the
                        ' window and snaps to 247.
                        If triangle5_3.Top - ctrl.Top + 53 <= 10 And triangle5_3.Top - ctrl.Top + 53 >= -10 Then
                           If triangle5_3.Left - ctrl.Left <= 10 And triangle5_3.Left - ctrl.Left >= -10 Then
                              If couleur = 3 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle, 9, 12) & "h" : chiffrage()
                                 chiffre2h = chiffreh
                                 triangle5_3.Top = ctrl.Top - 53
                                 triangle5_3.Left = ctrl.Left
                                 triangle5_3.Enabled = False
                                 trg3 = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  End If
               Next
            Next
         Next

         If trg3 = 1 Then
            ' Side neighbours are then looked for at exact positions: one 30 pixels to the left
            ' through its "d" entry (codes 1 or 4) and, in the next scan, one 30 pixels to the
            ' right through its "g" entry (codes 2 or 4); either match sets trd3.
            For c = 1 To 61 Step 1
               For d = 2 To 6 Step 2
                  triangle2 = "triangle" & c & "_" & d
                  For Each ctrl2 In Panel1.Controls
                     If ctrl2.Name = triangle2 Then
                        If Not ctrl2.Enabled Then
                           couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : couleur_triangle()
                           If triangle5_3.Left - 30 = ctrl2.Left And triangle5_3.Top = ctrl2.Top Then
                              If couleur = 1 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : chiffrage()
                                 chiffre3d = chiffred
                                 trd3 = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 triangle5_3.Enabled = True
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
            For f = 1 To 61 Step 1
               For g = 2 To 6 Step 2
                  triangle3 = "triangle" & f & "_" & g
                  For Each ctrl3 In Panel1.Controls
                     If ctrl3.Name = triangle3 Then
                        If Not ctrl3.Enabled Then
                           couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : couleur_triangle()
                           If triangle5_3.Left + 30 = ctrl3.Left And triangle5_3.Top = ctrl3.Top Then
                              If couleur = 2 Or couleur = 4 Then
                                 chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : chiffrage()
                                 chiffre3g = chiffreg
                                 trd3 = 1
                              Else
                                 triangle5_3.Top = triangle5_2.Top
                                 triangle5_3.Left = triangle5_2.Left
                                 triangle5_3.Enabled = True
                                 Exit Sub
                              End If
                           End If
                        End If
                     End If
                  Next
               Next
            Next
         End If

         ' The occupancy test for the above slot undoes the drop when a locked odd-suffixed piece
         ' already sits exactly there.
         For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
               triangle4 = "triangle" & h & "_" & i
               For Each ctrl4 In Panel1.Controls

                  If ctrl4.Name = triangle4 Then
                     If Not ctrl4.Enabled Then
                        If triangle5_3.Top = ctrl4.Top And triangle5_3.Left = ctrl4.Left And ctrl4.Name <> "triangle5_3" Then 'que  il  ne soit pas sur lui même
                           triangle5_3.Enabled = True
                           triangle5_3.Top = triangle5_2.Top
                           triangle5_3.Left = triangle5_2.Left
                           triangle5_3.Enabled = True
                           Exit Sub

                        End If

                     End If
                  End If
               Next
            Next
         Next

         ' In this branch the first row pairs chiffre2h with chiffre1b, and when trd3 is set the
         ' second row pairs chiffre3d with chiffre1g.
         If trg3 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1" 'timer

            If operation = 1 Then ' addition  car > à gauche aussi
               calcul.chiffre1.Text = chiffre2h 'car plus grand chiffre en 1er
               calcul.chiffre2.Text = chiffre1b
               calcul.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
               If chiffre2h > chiffre1b Then '> à gauche aussi
                  calcul.chiffre1.Text = chiffre2h 'car plus grand chiffre en 1er
                  calcul.chiffre2.Text = chiffre1b
               Else
                  calcul.chiffre1.Text = chiffre1b
                  calcul.chiffre2.Text = chiffre2h
               End If
               calcul.signe1.Text = "-"
            ElseIf operation = 3 Then  'multiplication
               Randomize()
               mul = Int((2 * Rnd()) + 1)
               If mul = 1 Then
                  calcul.chiffre1.Text = chiffre2h
                  calcul.chiffre2.Text = chiffre1b
               Else
                  calcul.chiffre1.Text = chiffre1b
                  calcul.chiffre2.Text = chiffre2h
               End If
               calcul.signe1.Text = "x"
            ElseIf operation = 4 Then 'division >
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
               If operation = 1 Then ' addition
                  calcul.chiffre3.Text = chiffre3d
                  calcul.chiffre4.Text = chiffre1g
                  calcul.signe2.Text = "+"
               ElseIf operation = 2 Then 'soustraction
                  If chiffre3d > chiffre1g Then
                     calcul.chiffre3.Text = chiffre3d
                     calcul.chiffre4.Text = chiffre1g
                  Else
                     calcul.chiffre3.Text = chiffre1g
                     calcul.chiffre4.Text = chiffre3d
                  End If
                  calcul.signe2.Text = "-"
               ElseIf operation = 3 Then  'multiplication
                  Randomize()
                  mul = Int((2 * Rnd()) + 1)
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

            ' The third row follows the same pattern as in the other branches, with chiffre4h
            ' against chiffre1b, and is filled only when trh3 is 1.
            If trh3 = 1 Then
               If operation = 1 Then ' addition
                  calcul.chiffre5.Text = chiffre4h
                  calcul.chiffre6.Text = chiffre1b
                  calcul.signe3.Text = "+"
               ElseIf operation = 2 Then 'soustraction
                  If chiffre4h > chiffre1b Then
                     calcul.chiffre5.Text = chiffre4h
                     calcul.chiffre6.Text = chiffre1b
                  Else
                     calcul.chiffre5.Text = chiffre1b
                     calcul.chiffre6.Text = chiffre4h
                  End If
                  calcul.signe3.Text = "-"
               ElseIf operation = 3 Then  'multiplication
                  Randomize()
                  mul = Int((2 * Rnd()) + 1)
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

            ' Absent rows are blanked here in the same way as in the other two branches.
            If trd3 = 0 Then 'pas de chiffre2 r2 et t2 caché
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

      ' With no anchor in any branch, the piece returns to triangle5_2's position. Rejected drops
      ' have already done this and left through Exit Sub before reaching this point.
      If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
         triangle5_3.Top = triangle5_2.Top
         triangle5_3.Left = triangle5_2.Left
      End If

      ' compteurtriangle counts accepted placements and is shown in compteur, so a count of 4
      ' becomes 5. Rejected drops exit early and never reach this increment.
      If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
         compteurtriangle = compteurtriangle + 1
         compteur.Text = compteurtriangle
      End If

   End Sub


End Class
