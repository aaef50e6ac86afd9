' Ends a drag of the triangle56_1 tile. A right release swaps it for triangle56_2, and a left
' release tries to snap it onto the grid beside a disabled (placed) tile. Three anchor modes are
' tried in order: a tile on its left, then on its right, then below it. Each later mode runs only
' if the earlier ones found nothing. From the snapped spot, the two other sides are checked for
' neighbours. Every side goes through couleur_triangle (couleur1 in, couleur out) and chiffrage
' (chiffre in, chiffred/chiffreg/chiffreh out), so call order matters. A success opens a
' calculseul window with one arithmetic row per touching side and bumps the tile counter.
Imports System.Media
Imports System.Console
Partial Public Class jeua3
  Inherits Form

  ''' <summary>
  ''' e.button is 1 for the left button and 2 for the right one. Everything this handler reads or
  ''' writes lives in fields, so each release first resets the flags it relies on.
  ''' </summary>
  Private Sub triangle56_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_1.MouseUpEvent
    ' The right button swaps in triangle56_2 for this tile. The snapping below does not run for
    ' triangle56_1 after a right release.
    If e.button = 2 Then
      triangle56_1.Visible = False
      triangle56_2.Visible = True
      triangle56_2.BringToFront()
      Exit Sub
    End If
    ' Any other button value leaves _mouseDown unchanged and still falls through to the snapping
    ' logic.
    If e.button = 1 Then
      _mouseDown = False
    End If


    ' trg1, trg2 and trg3 record which anchor mode succeeded: tile left of us, tile right of us,
    ' or tile below us. trd* and trh* record the extra neighbours found after that snap. They must
    ' start at 0, because every later branch treats 0 as "not found".
    trg1 = 0
    trd1 = 0
    trh1 = 0
    trg2 = 0
    trd2 = 0
    trh2 = 0
    trg3 = 0
    trd3 = 0
    trh3 = 0


    ' These are this tile's own side numbers. In the window, g is paired with a neighbour's d
    ' side, d with a neighbour's g side, and b with a neighbour's h side.
    chiffre1g = 3
    chiffre1d = 4
    chiffre1b = 2

    ' Mode 1 tries names triangle1_2 through triangle61_6 with even suffixes only. For each name
    ' it walks the whole of Panel1.Controls, so the cost is 183 names times the control count.
    For a = 1 To 61
      For b = 2 To 6 Step 2
        triangle = "triangle" & a & "_" & b
        For Each ctrl In Panel1.Controls
          If ctrl.Name = triangle Then
            ' Only disabled tiles are anchors here, and only those whose Top lies above socle1.Top
            ' minus one tile height.
            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
              ' Mid from position 9 drops the eight-letter "triangle" prefix, so "triangle12_4"
              ' yields "coul12_4d". couleur_triangle is expected to leave the code for that name
              ' in couleur, which the next test reads.
              couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
              couleur_triangle()
              ' This snaps when we sit within 10 pixels of one column (30 px) right of the anchor.
              ' Example: anchor at Top 100, Left 200, and drop at Top 106, Left 224. The
              ' differences are 6 and -6, so the tile snaps to Top 100, Left 230.
              If (triangle56_1.Top - ctrl.Top <= 10) And (triangle56_1.Top - ctrl.Top >= -10) And (triangle56_1.Left - (ctrl.Left + 30) <= 10) And (triangle56_1.Left - (ctrl.Left + 30) >= -10) Then
                ' On this side any code from 1 to 4 is accepted. Any other value rejects the drop.
                If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                  chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                  ' chiffrage reads chiffre, and the anchor's d-side number is then taken from
                  ' chiffred.
                  chiffrage()
                  chiffre2d = chiffred

                  ' Disabling marks the tile as placed. The scan keeps going after a snap, so
                  ' later controls are compared against the new, snapped position.
                  triangle56_1.Top = ctrl.Top
                  triangle56_1.Left = ctrl.Left + 30
                  triangle56_1.Enabled = False

                  trg1 = 1
                Else
                  ' On rejection, the tile jumps back to wherever triangle56_2 is. The exit skips
                  ' the window and the counter.
                  triangle56_1.Top = triangle56_2.Top
                  triangle56_1.Left = triangle56_2.Left
                  Exit Sub
                End If
              End If
            End If
          End If

        Next
      Next

    Next

    ' The neighbour scans use exact equality, because the tile now sits on the anchor's grid.
    If trg1 = 1 Then
      For c = 1 To 61
        For d = 2 To 6 Step 2
          triangle2 = "triangle" & c & "_" & d
          For Each ctrl2 In Panel1.Controls
            If ctrl2.Name = triangle2 Then
              If (ctrl2.Enabled = False) Then
                ' For the right-hand neighbour, its g side is the one that touches us.
                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                couleur_triangle()
                ' Continuing the example snapped at Top 100, Left 230, a right neighbour must sit
                ' exactly at Top 100, Left 260.
                If (((triangle56_1.Left + 30) = ctrl2.Left) And (triangle56_1.Top = ctrl2.Top)) Then
                  ' Only codes 3 or 4 are accepted on this pairing.
                  If (couleur = 3) Or (couleur = 4) Then
                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                    chiffrage()
                    chiffre3g = chiffreg
                    trd1 = 1
                  Else
                    ' This rejection re-enables the tile, since the snap above had disabled it.
                    triangle56_1.Top = triangle56_2.Top
                    triangle56_1.Left = triangle56_2.Left
                    triangle56_1.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If

          Next

        Next

      Next

    End If
    If (trg1 = 1) Then
      For f = 1 To 61
        For g = 2 To 6 Step 2
          triangle3 = "triangle" & f & "_" & g
          For Each ctrl3 In Panel1.Controls
            If ctrl3.Name = triangle3 Then
              If (ctrl3.Enabled = False) Then
                ' For the neighbour below, its h side is the one that touches us.
                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                couleur_triangle()
                ' Rows are 53 px apart, so for a tile at Top 100 the neighbour below must be at
                ' Top 153 in the same column.
                If (((triangle56_1.Top + 53) = ctrl3.Top) And (triangle56_1.Left = ctrl3.Left)) Then
                  ' Only codes 2 or 4 are accepted for a top/bottom contact.
                  If (couleur = 2) Or (couleur = 4) Then
                    chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                    chiffrage()
                    chiffre4h = chiffreh
                    trh1 = 1
                  Else
                    triangle56_1.Top = triangle56_2.Top
                    triangle56_1.Left = triangle56_2.Left
                    triangle56_1.Enabled = True
                    Exit Sub
                  End If
                End If
              End If
            End If

          Next

        Next

      Next


    End If

    ' This occupancy check scans odd-suffix placed tiles. If one sits exactly where triangle56_1
    ' now is, the drop is undone. triangle56_1 has an odd suffix itself, so it is excluded by
    ' name. The check runs whether or not mode 1 snapped.
    For h = 1 To 61
      For i = 1 To 5 Step 2
        triangle4 = "triangle" & h & "_" & i
        For Each ctrl4 In Panel1.Controls
          If ctrl4.Name = triangle4 Then
            If (ctrl4.Enabled = False) Then
              If (triangle56_1.Top = ctrl4.Top) And (triangle56_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_1") Then
                triangle56_1.Enabled = True
                triangle56_1.Top = triangle56_2.Top
                triangle56_1.Left = triangle56_2.Left
                triangle56_1.Enabled = True
                Exit Sub
              End If

            End If

          End If

        Next

      Next

    Next

    ' A fresh calculseul window is created and shown for each successful drop. Its labels are
    ' filled after Show.
    If trg1 = 1 Then

      Dim cc As New calculseul
      cc.Show()


      ' operation selects the sign: 1 for +, 2 for -, 3 for x, 4 for :. With any other value, none
      ' of the branches below set a sign or operands.
      If operation = 1 Then
        cc.chiffre1.Text = chiffre2d
        cc.chiffre2.Text = chiffre1g
        cc.signe1.Text = "+"

      ElseIf operation = 2 Then
        ' For subtraction the larger number goes first, so the result is never negative. Equal
        ' values take the Else branch, which shows the same numbers either way.
        If chiffre2d > chiffre1g Then
          cc.chiffre1.Text = chiffre2d
          cc.chiffre2.Text = chiffre1g
        Else
          cc.chiffre1.Text = chiffre1g
          cc.chiffre2.Text = chiffre2d
        End If
        cc.signe1.Text = "-"

      ElseIf operation = 3 Then
        ' Randomize reseeds from the system timer. Rnd is in [0,1), so Int(2 * Rnd() + 1) is 1 or
        ' 2. For example, Rnd 0.7 gives 2.4, which becomes 2. This randomly swaps the factor
        ' order.
        Randomize()
        mul = Int(2 * Rnd() + 1)
        If mul = 1 Then
          cc.chiffre1.Text = chiffre2d
          cc.chiffre2.Text = chiffre1g
        Else
          cc.chiffre1.Text = chiffre1g
          cc.chiffre2.Text = chiffre2d
        End If
        cc.signe1.Text = "x"

      ElseIf operation = 4 Then

        ' For division the larger number is placed first as the dividend, the same rule as
        ' subtraction.
        If chiffre2d > chiffre1g Then
          cc.chiffre1.Text = chiffre2d
          cc.chiffre2.Text = chiffre1g
        Else
          cc.chiffre1.Text = chiffre1g
          cc.chiffre2.Text = chiffre2d
        End If
        cc.signe1.Text = ":"
      End If

      ' Row 2 pairs the right neighbour's g number with our d number.
      If trd1 = 1 Then
        If operation = 1 Then
          cc.chiffre3.Text = chiffre3g
          cc.chiffre4.Text = chiffre1d
          cc.signe2.Text = "+"

        ElseIf operation = 2 Then
          If chiffre3g > chiffre1d Then
            cc.chiffre3.Text = chiffre3g
            cc.chiffre4.Text = chiffre1d
          Else
            cc.chiffre3.Text = chiffre1d
            cc.chiffre4.Text = chiffre3g
          End If
          cc.signe2.Text = "-"

        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)

          If mul = 1 Then
            cc.chiffre3.Text = chiffre3g
            cc.chiffre4.Text = chiffre1d
          Else
            cc.chiffre3.Text = chiffre1d
            cc.chiffre4.Text = chiffre3g
          End If

          cc.signe2.Text = "x"

        ElseIf operation = 4 Then
          If chiffre3g > chiffre1d Then
            cc.chiffre3.Text = chiffre3g
            cc.chiffre4.Text = chiffre1d
          Else
            cc.chiffre3.Text = chiffre1d
            cc.chiffre4.Text = chiffre3g
          End If

          cc.signe2.Text = ":"
        End If
      End If

      ' Row 3 pairs the lower neighbour's h number with our b number.
      If trh1 = 1 Then
        If operation = 1 Then
          cc.chiffre5.Text = chiffre4h
          cc.chiffre6.Text = chiffre1b
          cc.signe3.Text = "+"

        ElseIf operation = 2 Then
          If chiffre4h > chiffre1b Then
            cc.chiffre5.Text = chiffre4h
            cc.chiffre6.Text = chiffre1b
          Else
            cc.chiffre5.Text = chiffre1b
            cc.chiffre6.Text = chiffre4h
          End If
          cc.signe3.Text = "-"

        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)

          If mul = 1 Then
            cc.chiffre5.Text = chiffre4h
            cc.chiffre6.Text = chiffre1b
          Else
            cc.chiffre5.Text = chiffre1b
            cc.chiffre6.Text = chiffre4h
          End If

          cc.signe3.Text = "x"

        ElseIf operation = 4 Then
          If chiffre4h > chiffre1b Then
            cc.chiffre5.Text = chiffre4h
            cc.chiffre6.Text = chiffre1b
          Else
            cc.chiffre5.Text = chiffre1b
            cc.chiffre6.Text = chiffre4h
          End If

          cc.signe3.Text = ":"
        End If
      End If

      ' A row with no neighbour is filled with "/" and its result box is disabled.
      If trd1 = 0 Then
        cc.chiffre3.Text = "/"
        cc.chiffre4.Text = "/"
        cc.resultat2.Text = "/"
        cc.resultat2.Enabled = False
      End If

      If trh1 = 0 Then
        cc.chiffre5.Text = "/"
        cc.chiffre6.Text = "/"
        cc.resultat3.Text = "/"
        cc.resultat3.Enabled = False
      End If

      ' The total is disabled only when just the first row is active.
      If (trd1 = 0) And (trh1 = 0) Then
        cc.total.Text = "/"
        cc.total.Enabled = False
      End If

      ' When chiffremultiple is 1, each active operand label is prefixed with nombrechiffre
      ' followed by " x".
      If chiffremultiple = 1 Then

        cc.m1.Text = nombrechiffre & " x"
        cc.m2.Text = nombrechiffre & " x"
        If trd1 = 1 Then
          cc.m3.Text = nombrechiffre & " x"
          cc.m4.Text = nombrechiffre & " x"
        End If

        If trh1 = 1 Then
          cc.m5.Text = nombrechiffre & " x"
          cc.m6.Text = nombrechiffre & " x"
        End If

      End If

    End If

    ' Mode 2 runs only if mode 1 found no anchor. Here triangle56_1 snaps one column left of a
    ' placed tile, matching our d side against that tile's g side.
    If trg1 = 0 Then
      For a = 1 To 61
        For b = 2 To 6 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
              If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                couleur_triangle()
                ' Example: anchor at Top 100, Left 200 gives a target of Left 170. A drop at Left
                ' 178 gives 178 - 170 = 8, which is within tolerance.
                If (triangle56_1.Top - ctrl.Top <= 10) And (triangle56_1.Top - ctrl.Top >= -10) And (triangle56_1.Left - (ctrl.Left - 30) <= 10) And (triangle56_1.Left - (ctrl.Left - 30) >= -10) Then
                  If (couleur = 3) Or (couleur = 4) Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                    chiffrage()
                    chiffre2g = chiffreg

                    triangle56_1.Top = ctrl.Top
                    triangle56_1.Left = ctrl.Left - 30
                    triangle56_1.Enabled = False

                    trg2 = 1
                    ' gauche is set to 1 only in this mode.
                    gauche = 1
                  Else
                    triangle56_1.Top = triangle56_2.Top
                    triangle56_1.Left = triangle56_2.Left
                    Exit Sub
                  End If
                End If
              End If
            End If

          Next
        Next

      Next
      If trg2 = 1 Then
        For c = 1 To 61
          For d = 2 To 6 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.Name = triangle2 Then
                If (ctrl2.Enabled = False) Then
                  ' With us to the right of it, the left neighbour's d side touches our g side.
                  ' Any code from 1 to 4 is accepted.
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If (((triangle56_1.Left - 30) = ctrl2.Left) And (triangle56_1.Top = ctrl2.Top)) Then
                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd2 = 1
                    Else
                      triangle56_1.Top = triangle56_2.Top
                      triangle56_1.Left = triangle56_2.Left
                      triangle56_1.Enabled = True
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
          For g = 2 To 6 Step 2
            triangle3 = "triangle" & f & "_" & g
            For Each ctrl3 In Panel1.Controls
              If ctrl3.Name = triangle3 Then
                If (ctrl3.Enabled = False) Then
                  couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                  couleur_triangle()
                  ' This is the same below-check as mode 1: Top plus 53, same Left, codes 2 or 4.
                  If (((triangle56_1.Top + 53) = ctrl3.Top) And (triangle56_1.Left = ctrl3.Left)) Then
                    If (couleur = 2) Or (couleur = 4) Then
                      chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                      chiffrage()
                      chiffre4h = chiffreh
                      trh2 = 1
                    Else
                      triangle56_1.Top = triangle56_2.Top
                      triangle56_1.Left = triangle56_2.Left
                      triangle56_1.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If

            Next

          Next

        Next

      End If

      ' The occupancy check is repeated. It runs even when trg2 is 0, in which case the tile is
      ' tested at the spot where it was dropped.
      For h = 1 To 61
        For i = 1 To 5 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
              If (ctrl4.Enabled = False) Then
                If (triangle56_1.Top = ctrl4.Top) And (triangle56_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_1") Then
                  triangle56_1.Enabled = True
                  triangle56_1.Top = triangle56_2.Top
                  triangle56_1.Left = triangle56_2.Left
                  triangle56_1.Enabled = True
                  Exit Sub
                End If
              End If
            End If

          Next

        Next
      Next
      ' Rows mirror mode 1. Row 1 is our d against the anchor's g, row 2 is our g against the left
      ' neighbour's d, and row 3 is our b against the tile below.
      If trg2 = 1 Then

        Dim cc As New calculseul
        cc.Show()


        If operation = 1 Then
          cc.chiffre1.Text = chiffre2g
          cc.chiffre2.Text = chiffre1d
          cc.signe1.Text = "+"

        ElseIf operation = 2 Then
          If chiffre2g > chiffre1d Then
            cc.chiffre1.Text = chiffre2g
            cc.chiffre2.Text = chiffre1d
          Else
            cc.chiffre1.Text = chiffre1d
            cc.chiffre2.Text = chiffre2g
          End If
          cc.signe1.Text = "-"

        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)

          If mul = 1 Then
            cc.chiffre1.Text = chiffre2g
            cc.chiffre2.Text = chiffre1d
          Else
            cc.chiffre1.Text = chiffre1d
            cc.chiffre2.Text = chiffre2g
          End If

          cc.signe1.Text = "x"

        ElseIf operation = 4 Then
          If chiffre2g > chiffre1d Then
            cc.chiffre1.Text = chiffre2g
            cc.chiffre2.Text = chiffre1d
          Else
            cc.chiffre1.Text = chiffre1d
            cc.chiffre2.Text = chiffre2g
          End If

          cc.signe1.Text = ":"
        End If
        If trd2 = 1 Then
          If operation = 1 Then
            cc.chiffre3.Text = chiffre3d
            cc.chiffre4.Text = chiffre1g
            cc.signe2.Text = "+"

          ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If
            cc.signe2.Text = "-"

          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)

            If mul = 1 Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If
            cc.signe2.Text = "x"

          ElseIf operation = 4 Then

            If chiffre3d > chiffre1g Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If
            cc.signe2.Text = ":"

          End If
        End If

        If trh2 = 1 Then
          If operation = 1 Then
            cc.chiffre5.Text = chiffre4h
            cc.chiffre6.Text = chiffre1b
            cc.signe3.Text = "+"

          ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If
            cc.signe3.Text = "-"

          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)

            If mul = 1 Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If

            cc.signe3.Text = "x"

          ElseIf operation = 4 Then

            If chiffre4h > chiffre1b Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If

            cc.signe3.Text = ":"
          End If
        End If

        If trd2 = 0 Then
          cc.chiffre3.Text = "/"
          cc.chiffre4.Text = "/"
          cc.resultat2.Text = "/"
          cc.resultat2.Enabled = False
        End If

        If trh2 = 0 Then
          cc.chiffre5.Text = "/"
          cc.chiffre6.Text = "/"
          cc.resultat3.Text = "/"
          cc.resultat3.Enabled = False
        End If

        If (trd2 = 0) And (trh2 = 0) Then
          cc.total.Text = "/"
          cc.total.Enabled = False
        End If

        If chiffremultiple = 1 Then

          cc.m1.Text = nombrechiffre & " x"
          cc.m2.Text = nombrechiffre & " x"
          If trd2 = 1 Then
            cc.m3.Text = nombrechiffre & " x"
            cc.m4.Text = nombrechiffre & " x"
          End If

          If trh2 = 1 Then
            cc.m5.Text = nombrechiffre & " x"
            cc.m6.Text = nombrechiffre & " x"
          End If

        End If

      End If
    End If

    ' Mode 3 runs only when neither side anchor worked. It snaps triangle56_1 one row (53 px)
    ' above a placed tile, matching that tile's h side.
    If (trg1 = 0) And (trg2 = 0) Then

      For a = 1 To 61
        For b = 2 To 6 Step 2
          triangle = "triangle" & a & "_" & b
          For Each ctrl In Panel1.Controls
            If ctrl.Name = triangle Then
              If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                couleur_triangle()
                ' Top - ctrl.Top + 53 near 0 means we sit about 53 px above the anchor. Example:
                ' anchor at Top 200, Left 150, and drop at Top 150, Left 155. The values are 3 and
                ' 5, so the tile snaps to Top 147, Left 150.
                If (triangle56_1.Top - ctrl.Top + 53 <= 10) And (triangle56_1.Top - ctrl.Top + 53 >= -10) And (triangle56_1.Left - ctrl.Left <= 10) And (triangle56_1.Left - ctrl.Left >= -10) Then
                  If (couleur = 2) Or (couleur = 4) Then
                    chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                    chiffrage()
                    chiffre2h = chiffreh

                    triangle56_1.Top = ctrl.Top - 53
                    triangle56_1.Left = ctrl.Left
                    triangle56_1.Enabled = False

                    trg3 = 1

                  Else
                    triangle56_1.Top = triangle56_2.Top
                    triangle56_1.Left = triangle56_2.Left
                    Exit Sub
                  End If
                End If
              End If
            End If

          Next

        Next

      Next

      ' From the snapped spot, this looks for a left neighbour exactly one column left, reading
      ' its d number into chiffre3d.
      If trg3 = 1 Then
        For c = 1 To 61
          For d = 2 To 6 Step 2
            triangle2 = "triangle" & c & "_" & d
            For Each ctrl2 In Panel1.Controls
              If ctrl2.Name = triangle2 Then
                If (ctrl2.Enabled = False) Then
                  couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                  couleur_triangle()
                  If (((triangle56_1.Left - 30) = ctrl2.Left) And (triangle56_1.Top = ctrl2.Top)) Then
                    If (couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4) Then
                      chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                      chiffrage()
                      chiffre3d = chiffred
                      trd3 = 1
                    Else
                      triangle56_1.Top = triangle56_2.Top
                      triangle56_1.Left = triangle56_2.Left
                      triangle56_1.Enabled = True
                      Exit Sub
                    End If
                  End If
                End If
              End If

            Next

          Next

        Next
        ' This checks for a right neighbour one column right, whose g side must carry code 3 or 4.
        ' A match sets chiffre3g and trd3.
        If trg3 = 1 Then
          For f = 1 To 61
            For g = 2 To 6 Step 2
              triangle3 = "triangle" & f & "_" & g
              For Each ctrl3 In Panel1.Controls
                If ctrl3.Name = triangle3 Then
                  If (ctrl3.Enabled = False) Then
                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                    couleur_triangle()
                    If (((triangle56_1.Left + 30) = ctrl3.Left) And (triangle56_1.Top = ctrl3.Top)) Then
                      If (couleur = 3) Or (couleur = 4) Then
                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                        chiffrage()
                        chiffre3g = chiffreg
                        trd3 = 1
                      Else
                        triangle56_1.Top = triangle56_2.Top
                        triangle56_1.Left = triangle56_2.Left
                        triangle56_1.Enabled = True
                        Exit Sub
                      End If
                    End If
                  End If
                End If

              Next

            Next

          Next

        End If
      End If

      ' The occupancy check is repeated for mode 3, with the same exact-position test as in the
      ' earlier modes.
      For h = 1 To 61
        For i = 1 To 5 Step 2
          triangle4 = "triangle" & h & "_" & i
          For Each ctrl4 In Panel1.Controls
            If ctrl4.Name = triangle4 Then
              If (ctrl4.Enabled = False) Then
                If (triangle56_1.Top = ctrl4.Top) And (triangle56_1.Left = ctrl4.Left) And (ctrl4.Name <> "triangle56_1") Then
                  triangle56_1.Enabled = True
                  triangle56_1.Top = triangle56_2.Top
                  triangle56_1.Left = triangle56_2.Left
                  triangle56_1.Enabled = True
                  Exit Sub
                End If
              End If


            End If

          Next

        Next

      Next
      ' Row 1 here pairs the anchor's h number with our b number.
      If trg3 = 1 Then

        Dim cc As New calculseul
        cc.Show()


        If operation = 1 Then
          cc.chiffre1.Text = chiffre2h
          cc.chiffre2.Text = chiffre1b
          cc.signe1.Text = "+"

        ElseIf operation = 2 Then
          If chiffre2h > chiffre1b Then
            cc.chiffre1.Text = chiffre2h
            cc.chiffre2.Text = chiffre1b
          Else
            cc.chiffre1.Text = chiffre1b
            cc.chiffre2.Text = chiffre2h
          End If
          cc.signe1.Text = "-"

        ElseIf operation = 3 Then
          Randomize()
          mul = Int(2 * Rnd() + 1)

          If mul = 1 Then
            cc.chiffre1.Text = chiffre2h
            cc.chiffre2.Text = chiffre1b
          Else
            cc.chiffre1.Text = chiffre1b
            cc.chiffre2.Text = chiffre2h
          End If

          cc.signe1.Text = "x"

        ElseIf operation = 4 Then
          If chiffre2h > chiffre1b Then
            cc.chiffre1.Text = chiffre2h
            cc.chiffre2.Text = chiffre1b
          Else
            cc.chiffre1.Text = chiffre1b
            cc.chiffre2.Text = chiffre2h
          End If

          cc.signe1.Text = ":"
        End If
        If trd3 = 1 Then
          If operation = 1 Then
            cc.chiffre3.Text = chiffre3d
            cc.chiffre4.Text = chiffre1g
            cc.signe2.Text = "+"

          ElseIf operation = 2 Then
            If chiffre3d > chiffre1g Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If
            cc.signe2.Text = "-"

          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)

            If mul = 1 Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If

            cc.signe2.Text = "x"

          ElseIf operation = 4 Then
            If chiffre3d > chiffre1g Then
              cc.chiffre3.Text = chiffre3d
              cc.chiffre4.Text = chiffre1g
            Else
              cc.chiffre3.Text = chiffre1g
              cc.chiffre4.Text = chiffre3d
            End If

            cc.signe2.Text = ":"
          End If
        End If

        If trh3 = 1 Then
          If operation = 1 Then
            cc.chiffre5.Text = chiffre4h
            cc.chiffre6.Text = chiffre1b
            cc.signe3.Text = "+"

          ElseIf operation = 2 Then
            If chiffre4h > chiffre1b Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If
            cc.signe3.Text = "-"

          ElseIf operation = 3 Then
            Randomize()
            mul = Int(2 * Rnd() + 1)

            If mul = 1 Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If

            cc.signe3.Text = "x"

          ElseIf operation = 4 Then
            If chiffre4h > chiffre1b Then
              cc.chiffre5.Text = chiffre4h
              cc.chiffre6.Text = chiffre1b
            Else
              cc.chiffre5.Text = chiffre1b
              cc.chiffre6.Text = chiffre4h
            End If

            cc.signe3.Text = ":"
          End If
        End If

        If trd3 = 0 Then
          cc.chiffre3.Text = "/"
          cc.chiffre4.Text = "/"
          cc.resultat2.Text = "/"
          cc.resultat2.Enabled = False
        End If

        If trh3 = 0 Then
          cc.chiffre5.Text = "/"
          cc.chiffre6.Text = "/"
          cc.resultat3.Text = "/"
          cc.resultat3.Enabled = False
        End If

        If (trd3 = 0) And (trh3 = 0) Then
          cc.total.Text = "/"
          cc.total.Enabled = False
        End If

        If chiffremultiple = 1 Then

          cc.m1.Text = nombrechiffre & " x"
          cc.m2.Text = nombrechiffre & " x"
          If trd3 = 1 Then
            cc.m3.Text = nombrechiffre & " x"
            cc.m4.Text = nombrechiffre & " x"
          End If

          If trh3 = 1 Then
            cc.m5.Text = nombrechiffre & " x"
            cc.m6.Text = nombrechiffre & " x"
          End If


        End If

      End If
    End If


    ' Only a successful anchor, in any mode, increments compteurtriangle and shows it in compteur.
    ' Early exits never reach this point.
    If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
      compteurtriangle = compteurtriangle + 1
      compteur.Text = compteurtriangle
    End If


    ' With no anchor in any mode, the tile is sent back to triangle56_2's position.
    If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
      triangle56_1.Top = triangle56_2.Top
      triangle56_1.Left = triangle56_2.Left
    End If


  End Sub

End Class
