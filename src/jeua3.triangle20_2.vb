' Handles the release of the dragged triangle piece triangle20_2 on panel1. A right click swaps it
' for triangle20_3. Any other release tries to snap it beside or below an already placed
' (disabled) triangle: first 30 px to its right, then 30 px to its left, then 53 px below it. Each
' attempt accepts a neighbour only if its edge code from couleur_triangle fits, then checks the
' other two sides for exactly touching neighbours and refuses exact overlaps with other placed
' pieces. A successful snap opens a calculseul form with one arithmetic line per touching edge and
' bumps compteur. Values pass to and from couleur_triangle and chiffrage through shared fields
' (couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb).
Imports AxTransPicture


Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The trg1, trg2 and trg3 flags record which of the three main placements succeeded. The trd
    ''' and trh flags record whether the second and third edge of that placement also found a
    ''' matching neighbour. The form and the counter at the end are driven only by these flags.
    ''' </summary>
    Private Sub triangle20_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle20_2.MouseUpEvent
        ' Button value 2 is the right button and 1 the left, following the usual VB button codes
        ' the TransPicture event passes on. A right click only exchanges this piece for
        ' triangle20_3, brings it to the front and returns, so no snapping or counting happens.
        if e.button = 2 then
            triangle20_2.visible = false
            triangle20_3.visible = true
            triangle20_3.bringtofront()
            exit sub
        end if
        ' Only a left release clears _mousedown. Any other button value (not 2) still runs all the
        ' placement logic below.
        if e.button = 1 then
            _mousedown = false
        end if
        ' All nine flags are cleared on every release, so a result from an earlier drop can never
        ' leak into this one's form or counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers for its g, d and h sides. Every arithmetic line pairs one
        ' of them with the number read from the neighbour's touching edge; for example, a first
        ' placement uses chiffre2d with chiffre1g (7).
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 1

        ' Candidate targets are names with suffix a_b, where a runs 1 to 61 and b is 1, 3 or 5,
        ' giving 183 names. Each name is compared against every control in panel1, and a name with
        ' no control simply matches nothing.
        for a = 1 to 61
            for b = 1 to 5 step 2
                triangle = "triangle" & a & "_" & b

                for each ctrl in panel1.controls
                    if ctrl.name = triangle then
                        ' Only disabled controls count, since a disabled triangle is one already
                        ' snapped in place. The drop also counts only while the piece's top is
                        ' higher than socle1's top minus triangle1_1's height. This height test
                        ' appears in each of the three main scans but not in the neighbour scans.
                        if ctrl.enabled = false And triangle20_2.top < socle1.top - triangle1_1.height then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the whole suffix, because 12 exceeds any suffix length. For example,
                            ' "triangle5_3" gives "coul5_3d", the key for that triangle's d edge.
                            couleur1 = "coul" & mid(triangle,9,12) & "d"
                            ' couleur_triangle is run with couleur1 set, and the couleur tested a
                            ' few lines down is read after this call for the same control. The
                            ' call is made for every disabled candidate, even ones too far away to
                            ' match.
                            call couleur_triangle()
                            ' Tolerance is ±10 px around the spot 30 px right of the target. For
                            ' example, with the target at left 100, top 200, a drop at left 135,
                            ' top 195 gives 135 - 130 = 5 and 195 - 200 = -5, so it matches and
                            ' snaps to left 130, top 200.
                            if triangle20_2.top - ctrl.top <= 10 And triangle20_2.top - ctrl.top >= -10 And triangle20_2.left - (ctrl.left + 30) <= 10 And triangle20_2.left - (ctrl.left + 30) >= -10 then
                                ' The target's d edge accepts codes 1 or 4. Code 4 is accepted by
                                ' every edge check in this handler.
                                if couleur = 1 or couleur = 4 then
                                    chiffre = "coul" & mid(triangle,9,12) & "d"
                                    ' chiffrage reads the key in chiffre, and its d-edge result is
                                    ' taken from chiffred right after the call.
                                    call chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap makes the equality tests in the neighbour
                                    ' scans below possible. Disabling marks the piece as placed,
                                    ' which also makes it a candidate target for later drops of
                                    ' other pieces.
                                    triangle20_2.top = ctrl.top
                                    triangle20_2.left = ctrl.left + 30
                                    triangle20_2.enabled = false
                                    ' The scan does not stop at the first match. Any later target
                                    ' within tolerance is processed too, and a later one with a
                                    ' wrong code still aborts through the else branch.
                                    trg1 = 1
                                else
                                    ' A nearby target with a code that does not fit sends the
                                    ' piece back to triangle20_1's position and leaves. No form is
                                    ' opened and the counter is not touched.
                                    triangle20_2.top = triangle20_1.top
                                    triangle20_2.left = triangle20_1.left
                                    exit sub
                                end if
                            end if
                        end if
                    End If
                Next
            next
        next
        ' The second edge needs exact coordinates, which hold only because the piece was snapped.
        ' A neighbour is looked for exactly 30 px to the right at the same top, and its g edge
        ' must carry code 3 or 4.
        if trg1 = 1 then
            for c = 1 to 61
                for d = 1 to 5 step 2
                    triangle2 = "triangle" & c & "_" & d

                    for each ctrl2 in panel1.controls
                        if ctrl2.name = triangle2 then
                            if ctrl2.enabled = false then
                                couleur1 = "coul" & mid(triangle2,9,12) & "g"
                                call couleur_triangle()
                                ' An exact equality is used here instead of a tolerance, because
                                ' both the piece and the neighbour sit on snapped positions.
                                if triangle20_2.left + 30 = ctrl2.left And triangle20_2.top = ctrl2.top then
                                    if couleur = 3 or couleur = 4 then
                                        chiffre = "coul" & mid(triangle2,9,12) & "g"
                                        call chiffrage()
                                        ' Stores the neighbour's g-edge number for the second
                                        ' arithmetic line; chiffreg is read right after chiffrage
                                        ' runs on the g key.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    else
                                        triangle20_2.top = triangle20_1.top
                                        triangle20_2.left = triangle20_1.left
                                        triangle20_2.enabled = true
                                        exit sub
                                    end if
                                end if
                            end if
                        End If
                    Next
                next
            next
        end if
        ' The third edge looks for a placed triangle exactly 53 px above with the same left. Its b
        ' edge must carry code 2 or 4, and its number goes to chiffre4b for the third line.
        if trg1 = 1 then
            for f = 1 to 61
                for g = 1 to 5 step 2
                    triangle3 = "triangle" & f & "_" & g

                    for each ctrl3 in panel1.controls
                        if ctrl3.name = triangle3 then
                            if ctrl3.enabled = false then
                                couleur1 = "coul" & mid(triangle3,9,12) & "b"
                                call couleur_triangle()
                                ' The fixed 53 px vertical step matches the one the third main
                                ' placement uses, where a piece dropped below a target is snapped
                                ' to target top + 53.
                                if triangle20_2.top - 53 = ctrl3.top And triangle20_2.left = ctrl3.left then
                                    if couleur = 2 or couleur = 4 then
                                        chiffre = "coul" & mid(triangle3,9,12) & "b"
                                        call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    else
                                        triangle20_2.top = triangle20_1.top
                                        triangle20_2.left = triangle20_1.left
                                        triangle20_2.enabled = true
                                        exit sub
                                    end if
                                end if
                            end if
                        End If
                    Next
                next
            next
        end if
        ' Refuses exact overlap with any disabled triangle whose suffix is 2, 4 or 6. The name
        ' test is needed because triangle20_2 is itself disabled after snapping and always shares
        ' its own coordinates. Without it, every successful snap would be undone. This check runs
        ' even when no snap happened, and then it compares the raw drop position.
        for h = 1 to 61
            for i = 2 to 6 step 2
                triangle4 = "triangle" & h & "_" & i

                for each ctrl4 in panel1.controls
                    if ctrl4.name = triangle4 then
                        if ctrl4.enabled = false then
                            ' A match restores the piece to triangle20_1's spot, re-enables it and
                            ' leaves, so no form opens and the counter stays as it was.
                            if triangle20_2.top = ctrl4.top And triangle20_2.left = ctrl4.left and ctrl4.name <> "triangle20_2" then
                                triangle20_2.enabled = true
                                triangle20_2.top = triangle20_1.top
                                triangle20_2.left = triangle20_1.left
                                triangle20_2.enabled = true
                                exit sub
                            end if
                        end if
                    End If
                Next
            next
        next

        ' A new calculseul form is created and shown for every successful first placement. Its
        ' fields are filled after Show, line by line from the flags.
        if trg1 = 1 then
            dim nombre3 as new calculseul
            nombre3.show()
            ' operation selects the arithmetic. For addition the neighbour's number comes first,
            ' then this piece's own number.
            if operation = 1 then
                nombre3.chiffre1.text = chiffre2d
                nombre3.chiffre2.text = chiffre1g
                nombre3.signe1.text = "+"
            elseif operation = 2 then
                if chiffre2d > chiffre1g then
                    nombre3.chiffre1.text = chiffre2d
                    nombre3.chiffre2.text = chiffre1g
                Else
                    nombre3.chiffre1.text = chiffre1g
                    nombre3.chiffre2.text = chiffre2d
                End If
                nombre3.signe1.text = "-"
            elseif operation = 3 then
                ' For multiplication the operand order is random. Randomize reseeds from the
                ' timer, and Rnd returns a value in [0, 1). 2 * Rnd + 1 then lies in [1, 3), so
                ' Int yields 1 or 2, each with about half the chance.
                randomize()
                mul = int((2 * rnd()) + 1)
                if mul = 1 then
                    nombre3.chiffre1.text = chiffre2d
                    nombre3.chiffre2.text = chiffre1g
                else
                    nombre3.chiffre1.text = chiffre1g
                    nombre3.chiffre2.text = chiffre2d
                End If
                nombre3.signe1.text = "x"
            elseif operation = 4 then
                if chiffre2d > chiffre1g then
                    nombre3.chiffre1.text = chiffre2d
                    nombre3.chiffre2.text = chiffre1g
                Else
                    nombre3.chiffre1.text = chiffre1g
                    nombre3.chiffre2.text = chiffre2d
                End If
                nombre3.signe1.text = ":"
            end if
            ' The second line exists only if the neighbour to the right matched. It pairs that
            ' neighbour's g number with this piece's d number (7).
            if trd1 = 1 then
                if operation = 1 then
                    nombre3.chiffre3.text = chiffre3g
                    nombre3.chiffre4.text = chiffre1d
                    nombre3.signe2.text = "+"
                elseif operation = 2 then
                    if chiffre3g > chiffre1d then
                        nombre3.chiffre3.text = chiffre3g
                        nombre3.chiffre4.text = chiffre1d
                    Else
                        nombre3.chiffre3.text = chiffre1d
                        nombre3.chiffre4.text = chiffre3g
                    End If
                    nombre3.signe2.text = "-"
                elseif operation = 3 then
                    randomize()
                    mul = int((2 * rnd()) + 1)
                    if mul = 1 then
                        nombre3.chiffre3.text = chiffre3g
                        nombre3.chiffre4.text = chiffre1d
                    else
                        nombre3.chiffre3.text = chiffre1d
                        nombre3.chiffre4.text = chiffre3g
                    End If
                    nombre3.signe2.text = "x"
                elseif operation = 4 then
                    if chiffre3g > chiffre1d then
                        nombre3.chiffre3.text = chiffre3g
                        nombre3.chiffre4.text = chiffre1d
                    Else
                        nombre3.chiffre3.text = chiffre1d
                        nombre3.chiffre4.text = chiffre3g
                    End If
                    nombre3.signe2.text = ":"
                end if
            end if
            ' The third line exists only if the neighbour above matched. It pairs that neighbour's
            ' b number with this piece's h number (1).
            if trh1 = 1 then
                if operation = 1 then
                    nombre3.chiffre5.text = chiffre4b
                    nombre3.chiffre6.text = chiffre1h
                    nombre3.signe3.text = "+"
                elseif operation = 2 then
                    if chiffre4b > chiffre1h then
                        nombre3.chiffre5.text = chiffre4b
                        nombre3.chiffre6.text = chiffre1h
                    Else
                        nombre3.chiffre5.text = chiffre1h
                        nombre3.chiffre6.text = chiffre4b
                    End If
                    nombre3.signe3.text = "-"
                elseif operation = 3 then
                    randomize()
                    mul = int((2 * rnd()) + 1)
                    if mul = 1 then
                        nombre3.chiffre5.text = chiffre4b
                        nombre3.chiffre6.text = chiffre1h
                    else
                        nombre3.chiffre5.text = chiffre1h
                        nombre3.chiffre6.text = chiffre4b
                    End If
                    nombre3.signe3.text = "x"
                elseif operation = 4 then
                    if chiffre4b > chiffre1h then
                        nombre3.chiffre5.text = chiffre4b
                        nombre3.chiffre6.text = chiffre1h
                    Else
                        nombre3.chiffre5.text = chiffre1h
                        nombre3.chiffre6.text = chiffre4b
                    End If
                    nombre3.signe3.text = ":"
                end if
            end if
            ' With no second neighbour, the second line's operands and answer box are shown as
            ' "/", and the answer box is disabled so no entry is expected there.
            if trd1 = 0 then
                nombre3.chiffre3.text = "/"
                nombre3.chiffre4.text = "/"
                nombre3.resultat2.text = "/"
                nombre3.resultat2.enabled = false
            end if
            ' The same blanking applies to the third line when no neighbour above was found.
            if trh1 = 0 then
                nombre3.chiffre5.text = "/"
                nombre3.chiffre6.text = "/"
                nombre3.resultat3.text = "/"
                nombre3.resultat3.enabled = false
            end if
            ' The total box is blanked and disabled only when the first line is the only one.
            if trd1 = 0 and trh1 = 0 then
                nombre3.total.text = "/"
                nombre3.total.enabled = false
            end if
            ' When chiffremultiple is 1, each filled line's operand labels get nombrechiffre
            ' followed by " x". Labels of lines that were blanked are left as they were.
            if chiffremultiple = 1 then
                nombre3.m1.text = nombrechiffre & " x"
                nombre3.m2.text = nombrechiffre & " x"
                if trd1 = 1 then
                    nombre3.m3.text = nombrechiffre & " x"
                    nombre3.m4.text = nombrechiffre & " x"
                End If
                if trh1 = 1 then
                    nombre3.m5.text = nombrechiffre & " x"
                    nombre3.m6.text = nombrechiffre & " x"
                End If
            end if
        end if

        ' The left-side placement is tried only when no right-side placement happened on this
        ' release.
        if trg1 = 0 then
            for a = 1 to 61
                for b = 1 to 5 step 2
                    triangle = "triangle" & a & "_" & b

                    for each ctrl in panel1.controls
                        if ctrl.name = triangle then
                            if ctrl.enabled = false And triangle20_2.top < socle1.top - triangle1_1.height then
                                ' Here the target's g key is read, because the piece lands on the
                                ' target's left side.
                                couleur1 = "coul" & mid(triangle,9,12) & "g"
                                call couleur_triangle()
                                ' Tolerance is ±10 px around the spot 30 px left of the target.
                                ' For example, a target at left 100 and a drop at left 63 gives 63
                                ' - 70 = -7, so the piece snaps to left 70.
                                if triangle20_2.top - ctrl.top <= 10 And triangle20_2.top - ctrl.top >= -10 And triangle20_2.left - (ctrl.left - 30) <= 10 And triangle20_2.left - (ctrl.left - 30) >= -10 then
                                    ' A target's g edge accepts codes 3 or 4, the same rule the
                                    ' right-side placement applies to its second neighbour.
                                    if couleur = 3 or couleur = 4 then
                                        chiffre = "coul" & mid(triangle,9,12) & "g"
                                        call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_2.top = ctrl.top
                                        triangle20_2.left = ctrl.left - 30
                                        triangle20_2.enabled = false
                                        trg2 = 1
                                        ' gauche is set only in this branch and is not cleared at
                                        ' the start of this handler.
                                        gauche = 1
                                    else
                                        ' As with the first scan, a nearby target with a code that
                                        ' does not fit returns the piece and ends the handler
                                        ' before any counting.
                                        triangle20_2.top = triangle20_1.top
                                        triangle20_2.left = triangle20_1.left
                                        exit sub
                                    end if
                                end if
                            end if
                        End If
                    Next
                next
            next
            ' Looks for a placed triangle exactly 30 px to the left of the snapped piece. Its d
            ' edge must carry code 1 or 4, and its number becomes chiffre3d.
            if trg2 = 1 then
                for c = 1 to 61
                    for d = 1 to 5 step 2
                        triangle2 = "triangle" & c & "_" & d

                        for each ctrl2 in panel1.controls
                            if ctrl2.name = triangle2 then
                                if ctrl2.enabled = false then
                                    couleur1 = "coul" & mid(triangle2,9,12) & "d"
                                    call couleur_triangle()
                                    if triangle20_2.left - 30 = ctrl2.left And triangle20_2.top = ctrl2.top then
                                        if couleur = 1 or couleur = 4 then
                                            chiffre = "coul" & mid(triangle2,9,12) & "d"
                                            call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        else
                                            ' The piece was disabled by the snap, so it is
                                            ' re-enabled before going back to triangle20_1's spot.
                                            triangle20_2.top = triangle20_1.top
                                            triangle20_2.left = triangle20_1.left
                                            triangle20_2.enabled = true
                                            exit sub
                                        end if
                                    end if
                                end if
                            End If
                        Next
                    next
                next
            end if
            ' The check above is the same as in the first placement: 53 px up, b edge with code 2
            ' or 4. It writes the same chiffre4b field.
            if trg2 = 1 then
                for f = 1 to 61
                    for g = 1 to 5 step 2
                        triangle3 = "triangle" & f & "_" & g

                        for each ctrl3 in panel1.controls
                            if ctrl3.name = triangle3 then
                                if ctrl3.enabled = false then
                                    couleur1 = "coul" & mid(triangle3,9,12) & "b"
                                    call couleur_triangle()
                                    if triangle20_2.top - 53 = ctrl3.top And triangle20_2.left = ctrl3.left then
                                        if couleur = 2 or couleur = 4 then
                                            chiffre = "coul" & mid(triangle3,9,12) & "b"
                                            call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        else
                                            triangle20_2.top = triangle20_1.top
                                            triangle20_2.left = triangle20_1.left
                                            triangle20_2.enabled = true
                                            exit sub
                                        end if
                                    end if
                                end if
                            End If
                        Next
                    next
                next
            end if
            ' The overlap check is repeated so that this placement's snapped position is tested
            ' too. When trg2 is 0 it only re-tests the unmoved drop position.
            for h = 1 to 61
                for i = 2 to 6 step 2
                    triangle4 = "triangle" & h & "_" & i

                    for each ctrl4 in panel1.controls
                        if ctrl4.name = triangle4 then
                            if ctrl4.enabled = false then
                                if triangle20_2.top = ctrl4.top And triangle20_2.left = ctrl4.left and ctrl4.name <> "triangle20_2" then
                                    triangle20_2.enabled = true
                                    triangle20_2.top = triangle20_1.top
                                    triangle20_2.left = triangle20_1.left
                                    triangle20_2.enabled = true
                                    exit sub
                                end if
                            end if
                        End If
                    Next
                next
            next
            ' The form pairs chiffre2g with chiffre1d, then chiffre3d with chiffre1g, then
            ' chiffre4b with chiffre1h. This mirrors the right-side placement with the left and
            ' right edges swapped.
            if trg2 = 1 then
                dim nombre3 as new calculseul
                nombre3.show()
                if operation = 1 then
                    nombre3.chiffre1.text = chiffre2g
                    nombre3.chiffre2.text = chiffre1d
                    nombre3.signe1.text = "+"
                elseif operation = 2 then
                    ' Subtraction again writes the operand that compares greater first.
                    if chiffre2g > chiffre1d then
                        nombre3.chiffre1.text = chiffre2g
                        nombre3.chiffre2.text = chiffre1d
                    Else
                        nombre3.chiffre1.text = chiffre1d
                        nombre3.chiffre2.text = chiffre2g
                    End If
                    nombre3.signe1.text = "-"
                elseif operation = 3 then
                    ' Int(2 * Rnd + 1) is 1 or 2, picking one of the two operand orders for
                    ' multiplication.
                    randomize()
                    mul = int((2 * rnd()) + 1)
                    if mul = 1 then
                        nombre3.chiffre1.text = chiffre2g
                        nombre3.chiffre2.text = chiffre1d
                    else
                        nombre3.chiffre1.text = chiffre1d
                        nombre3.chiffre2.text = chiffre2g
                    End If
                    nombre3.signe1.text = "x"
                elseif operation = 4 then
                    if chiffre2g > chiffre1d then
                        nombre3.chiffre1.text = chiffre2g
                        nombre3.chiffre2.text = chiffre1d
                    Else
                        nombre3.chiffre1.text = chiffre1d
                        nombre3.chiffre2.text = chiffre2g
                    End If
                    nombre3.signe1.text = ":"
                end if
                ' The second line is present only if the left-hand neighbour matched.
                if trd2 = 1 then
                    if operation = 1 then
                        nombre3.chiffre3.text = chiffre3d
                        nombre3.chiffre4.text = chiffre1g
                        nombre3.signe2.text = "+"
                    elseif operation = 2 then
                        if chiffre3d > chiffre1g then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        Else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = "-"
                    elseif operation = 3 then
                        randomize()
                        mul = int((2 * rnd()) + 1)
                        if mul = 1 then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = "x"
                    elseif operation = 4 then
                        if chiffre3d > chiffre1g then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        Else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = ":"
                    end if
                end if
                ' The third line is present only if the neighbour above matched.
                if trh2 = 1 then
                    if operation = 1 then
                        nombre3.chiffre5.text = chiffre4b
                        nombre3.chiffre6.text = chiffre1h
                        nombre3.signe3.text = "+"
                    elseif operation = 2 then
                        if chiffre4b > chiffre1h then
                            nombre3.chiffre5.text = chiffre4b
                            nombre3.chiffre6.text = chiffre1h
                        Else
                            nombre3.chiffre5.text = chiffre1h
                            nombre3.chiffre6.text = chiffre4b
                        End If
                        nombre3.signe3.text = "-"
                    elseif operation = 3 then
                        randomize()
                        mul = int((2 * rnd()) + 1)
                        if mul = 1 then
                            nombre3.chiffre5.text = chiffre4b
                            nombre3.chiffre6.text = chiffre1h
                        else
                            nombre3.chiffre5.text = chiffre1h
                            nombre3.chiffre6.text = chiffre4b
                        End If
                        nombre3.signe3.text = "x"
                    elseif operation = 4 then
                        if chiffre4b > chiffre1h then
                            nombre3.chiffre5.text = chiffre4b
                            nombre3.chiffre6.text = chiffre1h
                        Else
                            nombre3.chiffre5.text = chiffre1h
                            nombre3.chiffre6.text = chiffre4b
                        End If
                        nombre3.signe3.text = ":"
                    end if
                end if
                ' Lines without a matching neighbour are shown as "/" and their answer boxes are
                ' disabled, as in the first placement.
                if trd2 = 0 then
                    nombre3.chiffre3.text = "/"
                    nombre3.chiffre4.text = "/"
                    nombre3.resultat2.text = "/"
                    nombre3.resultat2.enabled = false
                end if
                if trh2 = 0 then
                    nombre3.chiffre5.text = "/"
                    nombre3.chiffre6.text = "/"
                    nombre3.resultat3.text = "/"
                    nombre3.resultat3.enabled = false
                end if
                if trd2 = 0 and trh2 = 0 then
                    nombre3.total.text = "/"
                    nombre3.total.enabled = false
                end if
                ' Multiplier labels are filled only for lines that exist, using trd2 and trh2.
                if chiffremultiple = 1 then
                    nombre3.m1.text = nombrechiffre & " x"
                    nombre3.m2.text = nombrechiffre & " x"
                    if trd2 = 1 then
                        nombre3.m3.text = nombrechiffre & " x"
                        nombre3.m4.text = nombrechiffre & " x"
                    End If
                    if trh2 = 1 then
                        nombre3.m5.text = nombrechiffre & " x"
                        nombre3.m6.text = nombrechiffre & " x"
                    End If
                End If
            end if
        End If

        ' The below placement is tried only when both side placements failed. Here the target's b
        ' edge is read, because the piece sits under it.
        if trg1 = 0 and trg2 = 0 then
            for a = 1 to 61
                for b = 1 to 5 step 2
                    triangle = "triangle" & a & "_" & b

                    for each ctrl in panel1.controls
                        if ctrl.name = triangle then
                            if ctrl.enabled = false And triangle20_2.top < socle1.top - triangle1_1.height then
                                couleur1 = "coul" & mid(triangle,9,12) & "b"
                                call couleur_triangle()
                                ' Tolerance is ±10 px around the spot 53 px below the target, at
                                ' the same left. For example, a target at top 100 and a drop at
                                ' top 150 gives 150 - 100 - 53 = -3, so the piece snaps to top
                                ' 153.
                                if triangle20_2.top - ctrl.top - 53 <= 10 And triangle20_2.top - ctrl.top - 53 >= -10 And triangle20_2.left - ctrl.left <= 10 And triangle20_2.left - ctrl.left >= -10 then
                                    ' A b edge accepts codes 2 or 4.
                                    if couleur = 2 or couleur = 4 then
                                        chiffre = "coul" & mid(triangle,9,12) & "b"
                                        call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle20_2.top = ctrl.top + 53
                                        triangle20_2.left = ctrl.left
                                        triangle20_2.enabled = false
                                        trg3 = 1
                                    else
                                        triangle20_2.top = triangle20_1.top
                                        triangle20_2.left = triangle20_1.left
                                        exit sub
                                    end if
                                end if
                            end if
                        End If
                    Next
                next
            next
            ' After a below snap, the neighbour 30 px to the left must have a d edge with code 1
            ' or 4. Its number goes to chiffre3d.
            if trg3 = 1 then
                for c = 1 to 61
                    for d = 1 to 5 step 2
                        triangle2 = "triangle" & c & "_" & d

                        for each ctrl2 in panel1.controls
                            if ctrl2.name = triangle2 then
                                if ctrl2.enabled = false then
                                    couleur1 = "coul" & mid(triangle2,9,12) & "d"
                                    call couleur_triangle()
                                    if triangle20_2.left - 30 = ctrl2.left And triangle20_2.top = ctrl2.top then
                                        if couleur = 1 or couleur = 4 then
                                            chiffre = "coul" & mid(triangle2,9,12) & "d"
                                            call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        else
                                            triangle20_2.top = triangle20_1.top
                                            triangle20_2.left = triangle20_1.left
                                            triangle20_2.enabled = true
                                            exit sub
                                        end if
                                    end if
                                end if
                            End If
                        Next
                    next
                next
            end if
            ' The neighbour 30 px to the right must have a g edge with code 3 or 4. Its number
            ' goes to chiffre4g, a field used only by this placement.
            if trg3 = 1 then
                for f = 1 to 61
                    for g = 1 to 5 step 2
                        triangle3 = "triangle" & f & "_" & g

                        for each ctrl3 in panel1.controls
                            if ctrl3.name = triangle3 then
                                if ctrl3.enabled = false then
                                    couleur1 = "coul" & mid(triangle3,9,12) & "g"
                                    call couleur_triangle()
                                    if triangle20_2.left + 30 = ctrl3.left And triangle20_2.top = ctrl3.top then
                                        if couleur = 3 or couleur = 4 then
                                            chiffre = "coul" & mid(triangle3,9,12) & "g"
                                            call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        else
                                            ' Re-enables the piece before returning it, since the
                                            ' below snap had disabled it.
                                            triangle20_2.top = triangle20_1.top
                                            triangle20_2.left = triangle20_1.left
                                            triangle20_2.enabled = true
                                            exit sub
                                        end if
                                    end if
                                end if
                            End If
                        Next
                    next
                next
            end if
            ' The same exact-overlap refusal applies to the below placement, against placed
            ' triangles with even suffixes.
            for h = 1 to 61
                for i = 2 to 6 step 2
                    triangle4 = "triangle" & h & "_" & i

                    for each ctrl4 in panel1.controls
                        if ctrl4.name = triangle4 then
                            if ctrl4.enabled = false then
                                if triangle20_2.top = ctrl4.top And triangle20_2.left = ctrl4.left and ctrl4.name <> "triangle20_2" then
                                    triangle20_2.enabled = true
                                    triangle20_2.top = triangle20_1.top
                                    triangle20_2.left = triangle20_1.left
                                    triangle20_2.enabled = true
                                    exit sub
                                end if
                            end if
                        End If
                    Next
                next
            next
            ' The form pairs chiffre2b with chiffre1h, then chiffre3d with chiffre1g, then
            ' chiffre4g with chiffre1d. Each neighbour's number meets this piece's number for the
            ' edge it touches.
            if trg3 = 1 then
                dim nombre3 as new calculseul
                nombre3.show()
                if operation = 1 then
                    nombre3.chiffre1.text = chiffre2b
                    nombre3.chiffre2.text = chiffre1h
                    nombre3.signe1.text = "+"
                elseif operation = 2 then
                    ' Subtraction writes the operand that compares greater first.
                    if chiffre2b > chiffre1h then
                        nombre3.chiffre1.text = chiffre2b
                        nombre3.chiffre2.text = chiffre1h
                    Else
                        nombre3.chiffre1.text = chiffre1h
                        nombre3.chiffre2.text = chiffre2b
                    End If
                    nombre3.signe1.text = "-"
                elseif operation = 3 then
                    ' Int(2 * Rnd + 1) gives 1 or 2 and picks the operand order for
                    ' multiplication.
                    randomize()
                    mul = int((2 * rnd()) + 1)
                    if mul = 1 then
                        nombre3.chiffre1.text = chiffre2b
                        nombre3.chiffre2.text = chiffre1h
                    else
                        nombre3.chiffre1.text = chiffre1h
                        nombre3.chiffre2.text = chiffre2b
                    End If
                    nombre3.signe1.text = "x"
                elseif operation = 4 then
                    if chiffre2b > chiffre1h then
                        nombre3.chiffre1.text = chiffre2b
                        nombre3.chiffre2.text = chiffre1h
                    Else
                        nombre3.chiffre1.text = chiffre1h
                        nombre3.chiffre2.text = chiffre2b
                    End If
                    nombre3.signe1.text = ":"
                end if
                ' The second line depends on the left neighbour found after the below snap.
                if trd3 = 1 then
                    if operation = 1 then
                        nombre3.chiffre3.text = chiffre3d
                        nombre3.chiffre4.text = chiffre1g
                        nombre3.signe2.text = "+"
                    elseif operation = 2 then
                        if chiffre3d > chiffre1g then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        Else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = "-"
                    elseif operation = 3 then
                        randomize()
                        mul = int((2 * rnd()) + 1)
                        if mul = 1 then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = "x"
                    elseif operation = 4 then
                        if chiffre3d > chiffre1g then
                            nombre3.chiffre3.text = chiffre3d
                            nombre3.chiffre4.text = chiffre1g
                        Else
                            nombre3.chiffre3.text = chiffre1g
                            nombre3.chiffre4.text = chiffre3d
                        End If
                        nombre3.signe2.text = ":"
                    end if
                end if
                ' The third line depends on the right neighbour found after the below snap.
                if trh3 = 1 then
                    if operation = 1 then
                        nombre3.chiffre5.text = chiffre4g
                        nombre3.chiffre6.text = chiffre1d
                        nombre3.signe3.text = "+"
                    elseif operation = 2 then
                        if chiffre4g > chiffre1d then
                            nombre3.chiffre5.text = chiffre4g
                            nombre3.chiffre6.text = chiffre1d
                        Else
                            nombre3.chiffre5.text = chiffre1d
                            nombre3.chiffre6.text = chiffre4g
                        End If
                        nombre3.signe3.text = "-"
                    elseif operation = 3 then
                        randomize()
                        mul = int((2 * rnd()) + 1)
                        if mul = 1 then
                            nombre3.chiffre5.text = chiffre4g
                            nombre3.chiffre6.text = chiffre1d
                        else
                            nombre3.chiffre5.text = chiffre1d
                            nombre3.chiffre6.text = chiffre4g
                        End If
                        nombre3.signe3.text = "x"
                    elseif operation = 4 then
                        if chiffre4g > chiffre1d then
                            nombre3.chiffre5.text = chiffre4g
                            nombre3.chiffre6.text = chiffre1d
                        Else
                            nombre3.chiffre5.text = chiffre1d
                            nombre3.chiffre6.text = chiffre4g
                        End If
                        nombre3.signe3.text = ":"
                    end if
                end if
                ' Missing lines are blanked and their answer boxes disabled.
                if trd3 = 0 then
                    nombre3.chiffre3.text = "/"
                    nombre3.chiffre4.text = "/"
                    nombre3.resultat2.text = "/"
                    nombre3.resultat2.enabled = false
                end if
                if trh3 = 0 then
                    nombre3.chiffre5.text = "/"
                    nombre3.chiffre6.text = "/"
                    nombre3.resultat3.text = "/"
                    nombre3.resultat3.enabled = false
                end if
                ' The total is disabled only when the first line stands alone.
                if trd3 = 0 and trh3 = 0 then
                    nombre3.total.text = "/"
                    nombre3.total.enabled = false
                end if
                ' Multiplier labels follow trd3 and trh3 in the same way as in the other
                ' placements.
                if chiffremultiple = 1 then
                    nombre3.m1.text = nombrechiffre & " x"
                    nombre3.m2.text = nombrechiffre & " x"
                    if trd3 = 1 then
                        nombre3.m3.text = nombrechiffre & " x"
                        nombre3.m4.text = nombrechiffre & " x"
                    End If
                    if trh3 = 1 then
                        nombre3.m5.text = nombrechiffre & " x"
                        nombre3.m6.text = nombrechiffre & " x"
                    End If
                End If
            end if
        End If

        ' Nothing snapped, either because no target was near or because the piece was at or below
        ' the socle1 limit. The piece returns to triangle20_1's position.
        if trg1 = 0 and trg2 = 0 and trg3 = 0 then
            triangle20_2.top = triangle20_1.top
            triangle20_2.left = triangle20_1.left
        end if

        ' Only a release that passed every rejection check reaches this point with a flag set. It
        ' adds one to compteurtriangle and shows the new value in compteur.
        if trg1 = 1 or trg2 = 1 or trg3 = 1 then
            compteurtriangle = compteurtriangle + 1
            compteur.text = compteurtriangle
        end if
    End Sub

End Class
