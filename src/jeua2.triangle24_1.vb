' Handles the mouse release on the triangle24_1 picture tile: a right click swaps it for
' triangle24_2, and any other release tries to snap it against a tile already fixed in Panel1.
' Three attachments are tried in order: to the right of an anchor tile, to its left, and above it.
' Each later attachment runs only when the earlier ones found no anchor. Once the tile is snapped,
' the other tiles that now touch it are looked up at exact offsets of 30 px sideways and 53 px
' down. Every colour and number lookup goes through shared fields: couleur1 or chiffre is set to a
' key such as "coul12_4d", then couleur_triangle or chiffrage is called, and couleur, chiffred,
' chiffreg or chiffreh is read, so that order must be kept. A mismatch or an overlap sends the
' tile back to triangle24_2's position and leaves; a success opens a calculseul window with one
' arithmetic row per touching edge and raises the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "Form related"
    Private Sub triangle24_1_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_1.MouseUpEvent
        ' A right click hides this tile and shows triangle24_2 in its place. The placement checks
        ' below do not run.
        If e.button = 2 Then
            triangle24_1.Visible = False
            triangle24_2.Visible = True
            triangle24_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the shared _mouseDown flag. Every button other than 2,
        ' left or not, still goes on to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags are not declared in this method and keep their values between
        ' calls, so all nine are cleared before any search. trg1, trg2 and trg3 mark which
        ' attachment snapped the tile, and the trd and trh flags mark extra neighbours found after
        ' that attachment.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this tile carries on its g, d and b edges. Each one is later
        ' paired with the number read from the neighbour edge it touches; for example, chiffre1g
        ' (4) is paired with the d number of a tile lying to its left.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 6

        ' Attachment 1 builds every even-suffix name from triangle1_2 to triangle61_6 and compares
        ' it with the names of Panel1's controls; a name with no control simply finds nothing.
        ' Only a disabled control lying above socle1.Top minus one tile height can act as the
        ' anchor. Disabled is the state this handler gives a tile once it is snapped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle12_4 gives the key "coul12_4d". The length 12 only has to
                            ' reach past the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tile must lie within 10 px, both across and down, of the spot 30
                            ' px right of the anchor. Example: an anchor at Left 100, Top 200 and
                            ' a tile dropped at Left 125, Top 195 give offsets of -5 and -5, so
                            ' the tile snaps to Left 130, Top 200.
                            If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left + 30) <= 10 And triangle24_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must have colour 2 or 4. Colour 4 is also
                                ' accepted by every g and h check below.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage returns. The anchor's
                                    ' d number is kept in chiffre2d because it is used later for
                                    ' row 1 of the calculation window.
                                    chiffre2d = chiffred
                                    triangle24_1.Top = ctrl.Top
                                    triangle24_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. triangle24_1 has an odd
                                    ' suffix, so the even-suffix scans never match it, and the
                                    ' overlap check below skips it by name.
                                    triangle24_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' An anchor that is close enough but has the wrong colour
                                    ' rejects the drop, and the tile returns to where triangle24_2
                                    ' sits. The tile has not been disabled yet at this point, so
                                    ' no Enabled reset is needed.
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, this looks for a fixed tile exactly 30 px to its right at the
        ' same Top. Exact equality is used because the snap put the tile on coordinates taken from
        ' the anchor. No socle1 limit applies to these neighbours.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour's g edge meets this tile's d edge; its number goes
                                ' to chiffre3g for row 2.
                                If triangle24_1.Left + 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour undoes the snap: the tile moves back to
                                        ' triangle24_2's position and is enabled again, since it
                                        ' was disabled above, and the handler leaves before any
                                        ' window opens.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This looks for a fixed tile exactly 53 px below at the same Left. Its h colour must be 1
        ' or 4, and its h number goes to chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The same undo as above, this time for a lower neighbour
                                        ' with the wrong colour.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        triangle24_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the odd-suffix tiles (_1, _3, _5): if a fixed one sits on exactly the
        ' tile's coordinates, the drop is refused. The check runs whether or not attachment 1
        ' succeeded, and the name test keeps the just-disabled triangle24_1 from matching itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                ' Enabled is reset because attachment 1 may already have disabled
                                ' the tile.
                                triangle24_1.Enabled = True
                                triangle24_1.Top = triangle24_2.Top
                                triangle24_1.Left = triangle24_2.Left
                                triangle24_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attachment 1 passed every check, so a calculseul window is opened. Show returns at once,
        ' and its fields are then filled: row 1 comes from chiffre2d and this tile's chiffre1g.
        If trg1 = 1 Then
            Dim calc1 As New calculseul
            calc1.Show()
            ' operation chooses the sign. Any value other than 1 to 4 leaves chiffre1, chiffre2
            ' and signe1 as they are.
            If operation = 1 Then
                calc1.chiffre1.Text = CStr(chiffre2d)
                calc1.chiffre2.Text = CStr(chiffre1g)
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the answer is never negative.
                ' For example, chiffre2d 7 and chiffre1g 4 show 7 - 4. On a tie the Else branch
                ' runs, which shows the same value in both places.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = CStr(chiffre2d)
                    calc1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc1.chiffre1.Text = CStr(chiffre1g)
                    calc1.chiffre2.Text = CStr(chiffre2d)
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2 because
                ' Rnd lies in [0, 1), so the two factors of a product are shown in random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = CStr(chiffre2d)
                    calc1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc1.chiffre1.Text = CStr(chiffre1g)
                    calc1.chiffre2.Text = CStr(chiffre2d)
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first; for example, chiffre1g 4 and
                ' chiffre2d 2 show 4 : 2.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = CStr(chiffre2d)
                    calc1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calc1.chiffre1.Text = CStr(chiffre1g)
                    calc1.chiffre2.Text = CStr(chiffre2d)
                End If
                calc1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's g number chiffre3g with this tile's d number
            ' chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre3.Text = CStr(chiffre3g)
                    calc1.chiffre4.Text = CStr(chiffre1d)
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = CStr(chiffre3g)
                        calc1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre3.Text = CStr(chiffre1d)
                        calc1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = CStr(chiffre3g)
                        calc1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre3.Text = CStr(chiffre1d)
                        calc1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = CStr(chiffre3g)
                        calc1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre3.Text = CStr(chiffre1d)
                        calc1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number chiffre4h with this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = CStr(chiffre4h)
                    calc1.chiffre6.Text = CStr(chiffre1b)
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = CStr(chiffre4h)
                        calc1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc1.chiffre5.Text = CStr(chiffre1b)
                        calc1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = CStr(chiffre4h)
                        calc1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc1.chiffre5.Text = CStr(chiffre1b)
                        calc1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc1.chiffre5.Text = CStr(chiffre4h)
                        calc1.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calc1.chiffre5.Text = CStr(chiffre1b)
                        calc1.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calc1.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is filled with "/" and its answer box is disabled, so only
            ' rows for edges that really touch can be answered.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is disabled as well; a total is offered only
            ' when at least two rows are filled.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row are prefixed with
            ' nombrechiffre and " x". Rows 2 and 3 get the prefix only if they exist.
            If chiffremultiple = 1 Then
                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attachment 2 is tried only when attachment 1 found no anchor. The tile must lie within
        ' 10 px of the spot 30 px left of an anchor. Example: an anchor at Left 100 and a tile at
        ' Left 75 give 75 - 70 = 5, so the tile snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle24_1.Top - ctrl.Top <= 10 And triangle24_1.Top - ctrl.Top >= -10 And triangle24_1.Left - (ctrl.Left - 30) <= 10 And triangle24_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge must have colour 3 or 4, because it
                                    ' meets this tile's d edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number is later paired with this tile's
                                        ' chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle24_1.Top = ctrl.Top
                                        triangle24_1.Left = ctrl.Left - 30
                                        triangle24_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, when the tile has been
                                        ' placed on an anchor's left side.
                                        gauche = 1
                                    Else
                                        ' Wrong colour on a close anchor: the tile goes back to
                                        ' triangle24_2's position. It is still enabled here.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a fixed tile exactly 30 px to the left. Its d colour must be 2 or 4,
            ' and its d number goes to chiffre3d for row 2, where it is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undo the snap, enabling the tile again because it
                                            ' was disabled above.
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same lower-neighbour search as after attachment 1: 53 px down, an h colour of 1
            ' or 4, and the number stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle24_1.Top + 53 = ctrl3.Top And triangle24_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as before. An exact hit on a fixed odd-suffix tile refuses
            ' the drop before any calculseul window opens.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 now pairs the anchor's g number chiffre2g with chiffre1d. Subtraction and
            ' division still put the larger number first; for example, chiffre2g 5 and chiffre1d 9
            ' show 9 - 5.
            If trg2 = 1 Then
                Dim calc1 As New calculseul
                calc1.Show()
                If operation = 1 Then
                    calc1.chiffre1.Text = CStr(chiffre2g)
                    calc1.chiffre2.Text = CStr(chiffre1d)
                    calc1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = CStr(chiffre2g)
                        calc1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre1.Text = CStr(chiffre1d)
                        calc1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre1.Text = CStr(chiffre2g)
                        calc1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre1.Text = CStr(chiffre1d)
                        calc1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc1.chiffre1.Text = CStr(chiffre2g)
                        calc1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calc1.chiffre1.Text = CStr(chiffre1d)
                        calc1.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calc1.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's chiffre3d against this tile's g number
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre3.Text = CStr(chiffre3d)
                        calc1.chiffre4.Text = CStr(chiffre1g)
                        calc1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = CStr(chiffre3d)
                            calc1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc1.chiffre3.Text = CStr(chiffre1g)
                            calc1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1.chiffre3.Text = CStr(chiffre3d)
                            calc1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc1.chiffre3.Text = CStr(chiffre1g)
                            calc1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc1.chiffre3.Text = CStr(chiffre3d)
                            calc1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc1.chiffre3.Text = CStr(chiffre1g)
                            calc1.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built from chiffre4h and chiffre1b exactly as it is for attachment 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc1.chiffre5.Text = CStr(chiffre4h)
                        calc1.chiffre6.Text = CStr(chiffre1b)
                        calc1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = CStr(chiffre4h)
                            calc1.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc1.chiffre5.Text = CStr(chiffre1b)
                            calc1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc1.chiffre5.Text = CStr(chiffre4h)
                            calc1.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc1.chiffre5.Text = CStr(chiffre1b)
                            calc1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc1.chiffre5.Text = CStr(chiffre4h)
                            calc1.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc1.chiffre5.Text = CStr(chiffre1b)
                            calc1.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc1.signe3.Text = ":"
                    End If
                End If

                ' As before, a missing row shows "/" and its answer box is disabled, and the total
                ' box is disabled when only row 1 remains.
                If trd2 = 0 Then
                    calc1.chiffre3.Text = "/"
                    calc1.chiffre4.Text = "/"
                    calc1.resultat2.Text = "/"
                    calc1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc1.chiffre5.Text = "/"
                    calc1.chiffre6.Text = "/"
                    calc1.resultat3.Text = "/"
                    calc1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc1.total.Text = "/"
                    calc1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc1.m1.Text = nombrechiffre & " x"
                    calc1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc1.m3.Text = nombrechiffre & " x"
                        calc1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc1.m5.Text = nombrechiffre & " x"
                        calc1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Attachment 3 runs only when neither side attachment found an anchor. The tile must sit
        ' within 10 px of the spot 53 px above an anchor and within 10 px of its Left. Example: an
        ' anchor at Top 300 and a tile at Top 250 give 250 - 300 + 53 = 3, so the tile snaps to
        ' Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle24_1.Top - ctrl.Top + 53 <= 10 And triangle24_1.Top - ctrl.Top + 53 >= -10 And triangle24_1.Left - ctrl.Left <= 10 And triangle24_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor below must have colour 1 or 4 on its h edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's h number is later paired with this tile's
                                        ' chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle24_1.Top = ctrl.Top - 53
                                        triangle24_1.Left = ctrl.Left
                                        triangle24_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' Wrong colour on a close anchor: the tile, which is still
                                        ' enabled, goes back to triangle24_2's position.
                                        triangle24_1.Top = triangle24_2.Top
                                        triangle24_1.Left = triangle24_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile now above its anchor, this looks for a fixed tile exactly 30 px to the
            ' left. Its d colour must be 2 or 4, and its d number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_1.Left - 30 = ctrl2.Left And triangle24_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Undo the snap and enable the tile again before
                                            ' leaving.
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a fixed tile exactly 30 px to the right. Its g colour must be 3 or 4,
            ' and its g number goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle24_1.Left + 30 = ctrl3.Left And triangle24_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' The same undo for a right neighbour with the wrong
                                            ' colour.
                                            triangle24_1.Top = triangle24_2.Top
                                            triangle24_1.Left = triangle24_2.Left
                                            triangle24_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as for the other attachments, run before the window is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_1.Top = ctrl4.Top And triangle24_1.Left = ctrl4.Left And ctrl4.Name <> "triangle24_1" Then
                                    triangle24_1.Enabled = True
                                    triangle24_1.Top = triangle24_2.Top
                                    triangle24_1.Left = triangle24_2.Left
                                    triangle24_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower anchor's chiffre2h with this tile's chiffre1b, using the same
            ' sign and ordering rules.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = CStr(chiffre2h)
                    calc.chiffre2.Text = CStr(chiffre1b)
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = CStr(chiffre2h)
                        calc.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre1.Text = CStr(chiffre1b)
                        calc.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = CStr(chiffre2h)
                        calc.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre1.Text = CStr(chiffre1b)
                        calc.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = CStr(chiffre2h)
                        calc.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calc.chiffre1.Text = CStr(chiffre1b)
                        calc.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calc.signe1.Text = ":"
                End If

                ' Row 2 is filled from chiffre3d and chiffre1g when trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = CStr(chiffre3d)
                        calc.chiffre4.Text = CStr(chiffre1g)
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = CStr(chiffre3d)
                            calc.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc.chiffre3.Text = CStr(chiffre1g)
                            calc.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = CStr(chiffre3d)
                            calc.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc.chiffre3.Text = CStr(chiffre1g)
                            calc.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = CStr(chiffre3d)
                            calc.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calc.chiffre3.Text = CStr(chiffre1g)
                            calc.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = CStr(chiffre4h)
                        calc.chiffre6.Text = CStr(chiffre1b)
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = CStr(chiffre4h)
                            calc.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc.chiffre5.Text = CStr(chiffre1b)
                            calc.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = CStr(chiffre4h)
                            calc.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc.chiffre5.Text = CStr(chiffre1b)
                            calc.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc.chiffre5.Text = CStr(chiffre4h)
                            calc.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calc.chiffre5.Text = CStr(chiffre1b)
                            calc.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' A missing row is shown as "/" and its answer box is disabled, and the total box
                ' is disabled when only row 1 is filled.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Every rejection above leaves through Exit Sub, so the counter grows only for a drop that
        ' snapped and passed all neighbour and overlap checks. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No attachment matched, so the tile, which was never disabled on this path, is moved back
        ' to triangle24_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_1.Top = triangle24_2.Top
            triangle24_1.Left = triangle24_2.Left
        End If
    End Sub

#End Region
End Class
