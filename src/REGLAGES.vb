''' <summary>
''' Settings window for an arithmetic game. It loads the player names, mode, operations, level,
''' language and multiplier from an INI file through lireINI. Text boxes save themselves through
''' ecrireINI on every change, and check states are saved together in Button3_Click. Button1_Click
''' validates the choices, hides this form, draws a random operation among the ticked ones, writes
''' its sign and the player names into a new game form for the chosen mode, and shows that form
''' modally. The mode, level and language handlers keep the shared variables choixdumode, niveau,
''' langue and chiffremultiple in step with the controls. Because Load assigns Checked and Text,
''' those handlers and the TextChanged writers also run while the form is loading.
''' </summary>
Public Class REGLAGES
    Inherits System.Windows.Forms.Form

#Region " Code généré par le Concepteur Windows Form "

    ''' <summary>
    ''' Declares the user32 BlockInput function. A nonzero argument blocks keyboard and mouse input
    ''' to applications, zero unblocks it, and a nonzero return means the call succeeded.
    ''' </summary>
    Public Declare Function BlockInput Lib "user32" (ByVal fBlockIt As Integer) As Integer
#End Region

    ''' <summary>
    ''' The three checks run in a fixed order: a multiplier value when multiple is ticked, then at
    ''' least one operation, then one mode. Each failure shows a message and returns while the form
    ''' is still visible, because Me.Hide comes only after all three pass. Each mode branch then
    ''' builds its own game form, picks the operation, copies names in, and blocks in ShowDialog
    ''' until that form closes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click


        ' Only an empty box is refused. Text such as "." passes this test and is copied on to
        ' nombrechiffre unchanged.
        If multiple.Checked = True And nombre.Text = "" Then
            MessageBox.Show("Il faut entrer un nombre dans le multiplicateur ", "ERREUR")
            Exit Sub
        End If

        ' nombrechiffre is set before the operation and mode checks, so it keeps this value even
        ' if a later check cancels the click. When multiple is unticked, it keeps whatever it held
        ' before.
        If multiple.Checked = True Then
            nombrechiffre = nombre.Text
        End If
        ' And does not short-circuit, so all four Checked properties are read. The click stops
        ' here unless at least one operation is ticked.
        If addition.Checked = False And soustraction.Checked = False And division.Checked = False And multiplication.Checked = False Then
            MessageBox.Show("Il faut au moins cocher une opération", "ERREUR")
            Exit Sub
        End If


        ' The flags are rebuilt from the check boxes on every click, overwriting earlier values.
        ' The branch tests below compare all four flags at once, so each flag must be exactly 0 or
        ' 1.
        If addition.Checked = True Then addition1 = 1 Else addition1 = 0
        If soustraction.Checked = True Then soustraction1 = 1 Else soustraction1 = 0
        If division.Checked = True Then division1 = 1 Else division1 = 0
        If multiplication.Checked = True Then multiplication1 = 1 Else multiplication1 = 0
        ' The flags are already stored when this runs, so a click refused for a missing mode still
        ' leaves them updated.
        If seul.Checked = False And a2.Checked = False And a3.Checked = False And a4.Checked = False Then
            MessageBox.Show("Il faut choisir un mode", "ERREUR")
            Exit Sub
        End If
        ' The form is hidden rather than closed, so this instance stays alive. Nothing in this
        ' handler shows it again after the game form closes.
        Me.Hide()
        ' The four mode branches repeat the same operation-picking chain. Only the form type, the
        ' form shown first and the name fields differ, so any change to the chain must be made in
        ' all four.
        If seul.Checked = True Then


            ' r is shown without blocking, so it is already on screen when the modal game form
            ' opens over it.
            r.Show()

            ' Cursor.Clip takes screen coordinates, hence RectangleToScreen on the client area.
            ' The clip set two statements later replaces this one.
            Cursor.Clip = r.RectangleToScreen(r.ClientRectangle)
            Dim m As New seul
            ' The rectangle is taken before ShowDialog, from m's position at that moment. The
            ' pointer stays confined to it until Cursor.Clip is assigned again.
            Cursor.Clip = m.RectangleToScreen(m.ClientRectangle)

            ' All four operations ticked. operation holds the game code (1 for +, 2 for -, 3 for
            ' X, 4 for :), and the sign label is set to match.
            If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                ' Randomize reseeds Rnd from the system timer, so successive games do not repeat
                ' the same draw sequence.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(4 * Rnd + 1) is 1 to 4 with equal chance.
                ' For example, Rnd = 0.6 gives 2.4 + 1 = 3.4, so defsigne is 3 and the sign
                ' becomes X.
                defsigne = Int(((4 - 1 + 1) * Rnd()) + 1)
                ' Here defsigne maps one to one onto operation. In the narrower branches below,
                ' operation is then remapped to the code of an operation that is actually allowed.
                If defsigne = 1 Then operation = 1
                If defsigne = 2 Then operation = 2
                If defsigne = 3 Then operation = 3
                If defsigne = 4 Then operation = 4
                If operation = 1 Then m.signe.Text = "+"
                If operation = 2 Then m.signe.Text = "-"
                If operation = 3 Then m.signe.Text = "X"
                If operation = 4 Then m.signe.Text = ":"
            Else

                ' Three operations without multiplication. A draw of 3 would mean X, so the last
                ' test turns it into code 4 with the division sign, leaving codes 1, 2 and 4.
                If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                    Randomize()
                    ' Int(3 * Rnd + 1) yields 1, 2 or 3. For example, Rnd = 0.9 gives 2.7 + 1 =
                    ' 3.7, so the draw is 3 and becomes division.
                    defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                    If defsigne = 1 Then operation = 1
                    If defsigne = 2 Then operation = 2
                    If defsigne = 3 Then operation = 3
                    If operation = 1 Then m.signe.Text = "+"
                    If operation = 2 Then m.signe.Text = "-"
                    ' In a single-line If, every statement after the colon belongs to the Then
                    ' part, so the code change and the ":" sign both happen only when operation is
                    ' 3.
                    If operation = 3 Then operation = 4 : m.signe.Text = ":"
                Else

                    ' Three operations without division. Draws 1, 2 and 3 already equal the codes
                    ' for +, - and X, so nothing is remapped.
                    If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                        Randomize()
                        defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                        If defsigne = 1 Then operation = 1
                        If defsigne = 2 Then operation = 2
                        If defsigne = 3 Then operation = 3
                        If operation = 1 Then m.signe.Text = "+"
                        If operation = 2 Then m.signe.Text = "-"
                        If operation = 3 Then m.signe.Text = "X"
                    Else

                        ' Without subtraction, the middle draw stands for division: a draw of 2
                        ' becomes code 4, so the possible codes are 1, 4 and 3.
                        If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                            Randomize()
                            defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                            If defsigne = 1 Then operation = 1
                            If defsigne = 2 Then operation = 2
                            If defsigne = 3 Then operation = 3
                            If operation = 1 Then m.signe.Text = "+"
                            ' Remapping to 4 is harmless here because the next test looks for 3. A
                            ' remap to a value tested on a later line would also trigger that line
                            ' and overwrite the sign, so keep remapped values out of the remaining
                            ' tests.
                            If operation = 2 Then operation = 4 : m.signe.Text = ":"
                            If operation = 3 Then m.signe.Text = "X"
                        Else

                            ' Without addition, draw 1 stands for division (code 4), 2 for
                            ' subtraction and 3 for multiplication.
                            If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                                Randomize()
                                defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                If defsigne = 1 Then operation = 1
                                If defsigne = 2 Then operation = 2
                                If defsigne = 3 Then operation = 3
                                ' After 1 becomes 4, the two following tests check only 2 and 3,
                                ' so the division sign set here stays.
                                If operation = 1 Then operation = 4 : m.signe.Text = ":"
                                If operation = 2 Then m.signe.Text = "-"
                                If operation = 3 Then m.signe.Text = "X"
                            Else

                                ' Addition and subtraction only. Int(2 * Rnd + 1) is 1 or 2, for
                                ' example Rnd = 0.4 gives 1.8, so 1. Both values are already the
                                ' right codes.
                                If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                    Randomize()
                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                    If defsigne = 1 Then operation = 1
                                    If defsigne = 2 Then operation = 2

                                    If operation = 1 Then m.signe.Text = "+"
                                    If operation = 2 Then m.signe.Text = "-"

                                Else

                                    ' Addition and multiplication. A draw of 2 is turned into code
                                    ' 3 with the X sign.
                                    If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                        Randomize()
                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                        If defsigne = 1 Then operation = 1
                                        If defsigne = 2 Then operation = 2

                                        If operation = 1 Then m.signe.Text = "+"
                                        If operation = 2 Then operation = 3 : m.signe.Text = "X"
                                    Else

                                        ' Division and multiplication. 1 becomes 4 and 2 becomes
                                        ' 3. The second test looks for 2, not for the 4 just
                                        ' stored, so the two remaps cannot chain.
                                        If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                            Randomize()
                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                            If defsigne = 1 Then operation = 1
                                            If defsigne = 2 Then operation = 2

                                            If operation = 1 Then operation = 4 : m.signe.Text = ":"
                                            If operation = 2 Then operation = 3 : m.signe.Text = "X"
                                        Else

                                            ' Subtraction and division. Draw 1 becomes division
                                            ' (code 4) and draw 2 stays subtraction.
                                            If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                                                Randomize()
                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                If defsigne = 1 Then operation = 1
                                                If defsigne = 2 Then operation = 2

                                                If operation = 1 Then operation = 4 : m.signe.Text = ":"
                                                If operation = 2 Then m.signe.Text = "-"
                                            Else

                                                ' Addition and division. Draw 1 stays addition and
                                                ' draw 2 becomes division (code 4).
                                                If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                    Randomize()
                                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                    If defsigne = 1 Then operation = 1
                                                    If defsigne = 2 Then operation = 2

                                                    If operation = 1 Then m.signe.Text = "+"
                                                    If operation = 2 Then operation = 4 : m.signe.Text = ":"
                                                Else

                                                    ' Subtraction and multiplication. Draw 1 becomes
                                                    ' code 3, and the following test for 2 does not fire
                                                    ' on it.
                                                    If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                                        Randomize()
                                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                        If defsigne = 1 Then operation = 1
                                                        If defsigne = 2 Then operation = 2

                                                        If operation = 1 Then operation = 3 : m.signe.Text = "X"
                                                        If operation = 2 Then m.signe.Text = "-"
                                                    Else

                                                        ' A single ticked operation needs no draw, so
                                                        ' operation and the sign are set directly and
                                                        ' defsigne keeps its previous value.
                                                        If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 0 Then
                                                            operation = 1
                                                            m.signe.Text = "+"
                                                        Else

                                                            If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                                                operation = 2
                                                                m.signe.Text = "-"
                                                            Else

                                                                If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                                    operation = 4
                                                                    m.signe.Text = ":"

                                                                Else
                                                                    ' Fifteen flag combinations have their own branch:
                                                                    ' one with four operations, four with three, six
                                                                    ' with two and four with one. The all-zero case
                                                                    ' cannot reach here because the operation check
                                                                    ' already stopped the click, so this innermost If
                                                                    ' needs no Else.
                                                                    If addition1 = 0 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                                        operation = 3
                                                                        m.signe.Text = "X"
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The single name from nom1 fills the game form's three name labels. The opponent's
            ' score label is fixed to "PC", because this is the mode captioned as playing against
            ' the computer.
            m.nom11.Text = nom1.Text
            m.nom1.Text = nom1.Text
            m.nomscore.Text = nom1.Text
            m.pcscore.Text = "PC"


            ' ShowDialog blocks until m closes. The settings form stays hidden during and after
            ' the game.
            m.ShowDialog()

        Else

            ' Two-player mode follows the solo branch with a jeua2 form. The second name comes
            ' from nom3 instead of the fixed "PC".
            If a2.Checked = True Then

                ' jv is shown without blocking before the game form is built.
                jv.Show()

                Cursor.Clip = r.RectangleToScreen(r.ClientRectangle)
                Dim ja2 As New jeua2
                ' As in the solo branch, the final clip is the new form's client area, mapped to
                ' screen coordinates before the form is shown.
                Cursor.Clip = ja2.RectangleToScreen(ja2.ClientRectangle)

                ' The operation choice is identical to the solo branch; only the target label,
                ' ja2.signe, differs.
                If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                    Randomize()
                    defsigne = Int(((4 - 1 + 1) * Rnd()) + 1)
                    If defsigne = 1 Then operation = 1
                    If defsigne = 2 Then operation = 2
                    If defsigne = 3 Then operation = 3
                    If defsigne = 4 Then operation = 4
                    If operation = 1 Then ja2.signe.Text = "+"
                    If operation = 2 Then ja2.signe.Text = "-"
                    If operation = 3 Then ja2.signe.Text = "X"
                    If operation = 4 Then ja2.signe.Text = ":"
                Else

                    ' Same remapping table as the solo branch: without X, the third draw means
                    ' division and is stored as code 4.
                    If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                        Randomize()
                        defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                        If defsigne = 1 Then operation = 1
                        If defsigne = 2 Then operation = 2
                        If defsigne = 3 Then operation = 3
                        If operation = 1 Then ja2.signe.Text = "+"
                        If operation = 2 Then ja2.signe.Text = "-"
                        If operation = 3 Then operation = 4 : ja2.signe.Text = ":"
                    Else

                        If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                            Randomize()
                            defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                            If defsigne = 1 Then operation = 1
                            If defsigne = 2 Then operation = 2
                            If defsigne = 3 Then operation = 3
                            If operation = 1 Then ja2.signe.Text = "+"
                            If operation = 2 Then ja2.signe.Text = "-"
                            If operation = 3 Then ja2.signe.Text = "X"
                        Else

                            If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                Randomize()
                                defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                If defsigne = 1 Then operation = 1
                                If defsigne = 2 Then operation = 2
                                If defsigne = 3 Then operation = 3
                                If operation = 1 Then ja2.signe.Text = "+"
                                If operation = 2 Then operation = 4 : ja2.signe.Text = ":"
                                If operation = 3 Then ja2.signe.Text = "X"
                            Else

                                If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                                    Randomize()
                                    defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                    If defsigne = 1 Then operation = 1
                                    If defsigne = 2 Then operation = 2
                                    If defsigne = 3 Then operation = 3
                                    If operation = 1 Then operation = 4 : ja2.signe.Text = ":"
                                    If operation = 2 Then ja2.signe.Text = "-"
                                    If operation = 3 Then ja2.signe.Text = "X"
                                Else

                                    ' With two operations, Int(2 * Rnd + 1) gives 1 or 2. Remaps
                                    ' in the following branches turn these into the codes of the
                                    ' ticked operations.
                                    If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                        Randomize()
                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                        If defsigne = 1 Then operation = 1
                                        If defsigne = 2 Then operation = 2

                                        If operation = 1 Then ja2.signe.Text = "+"
                                        If operation = 2 Then ja2.signe.Text = "-"

                                    Else

                                        If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                            Randomize()
                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                            If defsigne = 1 Then operation = 1
                                            If defsigne = 2 Then operation = 2

                                            If operation = 1 Then ja2.signe.Text = "+"
                                            If operation = 2 Then operation = 3 : ja2.signe.Text = "X"
                                        Else

                                            If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                                Randomize()
                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                If defsigne = 1 Then operation = 1
                                                If defsigne = 2 Then operation = 2

                                                If operation = 1 Then operation = 4 : ja2.signe.Text = ":"
                                                If operation = 2 Then operation = 3 : ja2.signe.Text = "X"
                                            Else

                                                If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                                                    Randomize()
                                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                    If defsigne = 1 Then operation = 1
                                                    If defsigne = 2 Then operation = 2

                                                    If operation = 1 Then operation = 4 : ja2.signe.Text = ":"
                                                    If operation = 2 Then ja2.signe.Text = "-"
                                                Else

                                                    If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                        Randomize()
                                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                        If defsigne = 1 Then operation = 1
                                                        If defsigne = 2 Then operation = 2

                                                        If operation = 1 Then ja2.signe.Text = "+"
                                                        If operation = 2 Then operation = 4 : ja2.signe.Text = ":"
                                                    Else

                                                        If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                                            Randomize()
                                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                            If defsigne = 1 Then operation = 1
                                                            If defsigne = 2 Then operation = 2

                                                            If operation = 1 Then operation = 3 : ja2.signe.Text = "X"
                                                            If operation = 2 Then ja2.signe.Text = "-"
                                                        Else

                                                            ' The single-operation cases skip Randomize and Rnd
                                                            ' entirely.
                                                            If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 0 Then
                                                                operation = 1
                                                                ja2.signe.Text = "+"
                                                            Else

                                                                If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                                                    operation = 2
                                                                    ja2.signe.Text = "-"
                                                                Else

                                                                    If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                                        operation = 4
                                                                        ja2.signe.Text = ":"

                                                                    Else

                                                                        If addition1 = 0 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                                            operation = 3
                                                                            ja2.signe.Text = "X"

                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' nom2 fills the first player's three labels, and nom3 goes to the second score
                ' label. These are the two boxes the a2 handler makes visible.
                ja2.nom11.Text = nom2.Text
                ja2.nom1.Text = nom2.Text
                ja2.nomscore.Text = nom2.Text
                ja2.pcscore.Text = nom3.Text
                ja2.ShowDialog()
            Else

                ' Three-player mode uses a jeua3 form and the names from nom4 to nom6.
                If a3.Checked = True Then

                    ' jvr is shown without blocking before the game form opens.
                    jvr.Show()

                    Cursor.Clip = r.RectangleToScreen(r.ClientRectangle)
                    Dim ja3 As New jeua3
                    ' The pointer is confined to ja3's client area, computed before ja3 is shown.
                    Cursor.Clip = ja3.RectangleToScreen(ja3.ClientRectangle)

                    ' The same four-way draw as the other modes, written to ja3.signe.
                    If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                        Randomize()
                        defsigne = Int(((4 - 1 + 1) * Rnd()) + 1)
                        If defsigne = 1 Then operation = 1
                        If defsigne = 2 Then operation = 2
                        If defsigne = 3 Then operation = 3
                        If defsigne = 4 Then operation = 4
                        If operation = 1 Then ja3.signe.Text = "+"
                        If operation = 2 Then ja3.signe.Text = "-"
                        If operation = 3 Then ja3.signe.Text = "X"
                        If operation = 4 Then ja3.signe.Text = ":"
                    Else

                        ' As elsewhere, a third draw without multiplication becomes code 4 with
                        ' the ":" sign.
                        If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                            Randomize()
                            defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                            If defsigne = 1 Then operation = 1
                            If defsigne = 2 Then operation = 2
                            If defsigne = 3 Then operation = 3
                            If operation = 1 Then ja3.signe.Text = "+"
                            If operation = 2 Then ja3.signe.Text = "-"
                            If operation = 3 Then operation = 4 : ja3.signe.Text = ":"
                        Else

                            If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                Randomize()
                                defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                If defsigne = 1 Then operation = 1
                                If defsigne = 2 Then operation = 2
                                If defsigne = 3 Then operation = 3
                                If operation = 1 Then ja3.signe.Text = "+"
                                If operation = 2 Then ja3.signe.Text = "-"
                                If operation = 3 Then ja3.signe.Text = "X"
                            Else

                                If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                    Randomize()
                                    defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                    If defsigne = 1 Then operation = 1
                                    If defsigne = 2 Then operation = 2
                                    If defsigne = 3 Then operation = 3
                                    If operation = 1 Then ja3.signe.Text = "+"
                                    If operation = 2 Then operation = 4 : ja3.signe.Text = ":"
                                    If operation = 3 Then ja3.signe.Text = "X"
                                Else

                                    If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                                        Randomize()
                                        defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                        If defsigne = 1 Then operation = 1
                                        If defsigne = 2 Then operation = 2
                                        If defsigne = 3 Then operation = 3
                                        If operation = 1 Then operation = 4 : ja3.signe.Text = ":"
                                        If operation = 2 Then ja3.signe.Text = "-"
                                        If operation = 3 Then ja3.signe.Text = "X"
                                    Else

                                        If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                            Randomize()
                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                            If defsigne = 1 Then operation = 1
                                            If defsigne = 2 Then operation = 2

                                            If operation = 1 Then ja3.signe.Text = "+"
                                            If operation = 2 Then ja3.signe.Text = "-"

                                        Else

                                            If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                Randomize()
                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                If defsigne = 1 Then operation = 1
                                                If defsigne = 2 Then operation = 2

                                                If operation = 1 Then ja3.signe.Text = "+"
                                                If operation = 2 Then operation = 3 : ja3.signe.Text = "X"
                                            Else

                                                ' Both remaps in the division-plus-multiplication
                                                ' case test the original draw, so 1 ends as 4 and 2
                                                ' ends as 3.
                                                If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                                    Randomize()
                                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                    If defsigne = 1 Then operation = 1
                                                    If defsigne = 2 Then operation = 2

                                                    If operation = 1 Then operation = 4 : ja3.signe.Text = ":"
                                                    If operation = 2 Then operation = 3 : ja3.signe.Text = "X"
                                                Else

                                                    If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                                                        Randomize()
                                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                        If defsigne = 1 Then operation = 1
                                                        If defsigne = 2 Then operation = 2

                                                        If operation = 1 Then operation = 4 : ja3.signe.Text = ":"
                                                        If operation = 2 Then ja3.signe.Text = "-"
                                                    Else

                                                        If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                            Randomize()
                                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                            If defsigne = 1 Then operation = 1
                                                            If defsigne = 2 Then operation = 2

                                                            If operation = 1 Then ja3.signe.Text = "+"
                                                            If operation = 2 Then operation = 4 : ja3.signe.Text = ":"
                                                        Else

                                                            If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                                                Randomize()
                                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                                If defsigne = 1 Then operation = 1
                                                                If defsigne = 2 Then operation = 2

                                                                If operation = 1 Then operation = 3 : ja3.signe.Text = "X"
                                                                If operation = 2 Then ja3.signe.Text = "-"
                                                            Else

                                                                If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 0 Then
                                                                    operation = 1
                                                                    ja3.signe.Text = "+"
                                                                Else

                                                                    If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                                                        operation = 2
                                                                        ja3.signe.Text = "-"
                                                                    Else

                                                                        If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                                            operation = 4
                                                                            ja3.signe.Text = ":"

                                                                        Else

                                                                            If addition1 = 0 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                                                operation = 3
                                                                                ja3.signe.Text = "X"

                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' nom4 fills nom1, nomI and nomscoreI. nom5 and nom6 fill the second and third
                    ' name and score labels.
                    ja3.nom1.Text = nom4.Text
                    ja3.nomI.Text = nom4.Text
                    ja3.nomII.Text = nom5.Text
                    ja3.nomIII.Text = nom6.Text
                    ja3.nomscoreI.Text = nom4.Text
                    ja3.nomscoreII.Text = nom5.Text
                    ja3.nomscoreIII.Text = nom6.Text

                    ' Blocks until ja3 closes.
                    ja3.ShowDialog()
                Else

                    ' Since the mode check passed, a4 is the only remaining ticked mode when this
                    ' is reached.
                    If a4.Checked = True Then

                        ' jvrb is shown without blocking before the game form opens.
                        jvrb.Show()

                        Cursor.Clip = r.RectangleToScreen(r.ClientRectangle)
                        Dim ja4 As New jeua4
                        Cursor.Clip = ja4.RectangleToScreen(ja4.ClientRectangle)

                        ' The same operation chain again, written to ja4.signe.
                        If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                            Randomize()
                            defsigne = Int(((4 - 1 + 1) * Rnd()) + 1)
                            If defsigne = 1 Then operation = 1
                            If defsigne = 2 Then operation = 2
                            If defsigne = 3 Then operation = 3
                            If defsigne = 4 Then operation = 4
                            If operation = 1 Then ja4.signe.Text = "+"
                            If operation = 2 Then ja4.signe.Text = "-"
                            If operation = 3 Then ja4.signe.Text = "X"
                            If operation = 4 Then ja4.signe.Text = ":"
                        Else

                            If addition1 = 1 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                                Randomize()
                                defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                If defsigne = 1 Then operation = 1
                                If defsigne = 2 Then operation = 2
                                If defsigne = 3 Then operation = 3
                                If operation = 1 Then ja4.signe.Text = "+"
                                If operation = 2 Then ja4.signe.Text = "-"
                                If operation = 3 Then operation = 4 : ja4.signe.Text = ":"
                            Else

                                If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                    Randomize()
                                    defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                    If defsigne = 1 Then operation = 1
                                    If defsigne = 2 Then operation = 2
                                    If defsigne = 3 Then operation = 3
                                    If operation = 1 Then ja4.signe.Text = "+"
                                    If operation = 2 Then ja4.signe.Text = "-"
                                    If operation = 3 Then ja4.signe.Text = "X"
                                Else

                                    If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                        Randomize()
                                        defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                        If defsigne = 1 Then operation = 1
                                        If defsigne = 2 Then operation = 2
                                        If defsigne = 3 Then operation = 3
                                        If operation = 1 Then ja4.signe.Text = "+"
                                        If operation = 2 Then operation = 4 : ja4.signe.Text = ":"
                                        If operation = 3 Then ja4.signe.Text = "X"
                                    Else

                                        If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 1 Then
                                            Randomize()
                                            defsigne = Int(((3 - 1 + 1) * Rnd()) + 1)
                                            If defsigne = 1 Then operation = 1
                                            If defsigne = 2 Then operation = 2
                                            If defsigne = 3 Then operation = 3
                                            If operation = 1 Then operation = 4 : ja4.signe.Text = ":"
                                            If operation = 2 Then ja4.signe.Text = "-"
                                            If operation = 3 Then ja4.signe.Text = "X"
                                        Else

                                            If addition1 = 1 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                                Randomize()
                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                If defsigne = 1 Then operation = 1
                                                If defsigne = 2 Then operation = 2

                                                If operation = 1 Then ja4.signe.Text = "+"
                                                If operation = 2 Then ja4.signe.Text = "-"

                                            Else

                                                If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                    Randomize()
                                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                    If defsigne = 1 Then operation = 1
                                                    If defsigne = 2 Then operation = 2

                                                    If operation = 1 Then ja4.signe.Text = "+"
                                                    If operation = 2 Then operation = 3 : ja4.signe.Text = "X"
                                                Else

                                                    If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 1 Then
                                                        Randomize()
                                                        defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                        If defsigne = 1 Then operation = 1
                                                        If defsigne = 2 Then operation = 2

                                                        If operation = 1 Then operation = 4 : ja4.signe.Text = ":"
                                                        If operation = 2 Then operation = 3 : ja4.signe.Text = "X"
                                                    Else

                                                        If addition1 = 0 And soustraction1 = 1 And division1 = 1 And multiplication1 = 0 Then
                                                            Randomize()
                                                            defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                            If defsigne = 1 Then operation = 1
                                                            If defsigne = 2 Then operation = 2

                                                            If operation = 1 Then operation = 4 : ja4.signe.Text = ":"
                                                            If operation = 2 Then ja4.signe.Text = "-"
                                                        Else

                                                            If addition1 = 1 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                                Randomize()
                                                                defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                                If defsigne = 1 Then operation = 1
                                                                If defsigne = 2 Then operation = 2

                                                                If operation = 1 Then ja4.signe.Text = "+"
                                                                If operation = 2 Then operation = 4 : ja4.signe.Text = ":"
                                                            Else

                                                                ' Subtraction and multiplication: draw 1 becomes
                                                                ' code 3 and draw 2 stays code 2.
                                                                If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 1 Then
                                                                    Randomize()
                                                                    defsigne = Int(((2 - 1 + 1) * Rnd()) + 1)
                                                                    If defsigne = 1 Then operation = 1
                                                                    If defsigne = 2 Then operation = 2

                                                                    If operation = 1 Then operation = 3 : ja4.signe.Text = "X"
                                                                    If operation = 2 Then ja4.signe.Text = "-"
                                                                Else

                                                                    If addition1 = 1 And soustraction1 = 0 And division1 = 0 And multiplication1 = 0 Then
                                                                        operation = 1
                                                                        ja4.signe.Text = "+"
                                                                    Else

                                                                        If addition1 = 0 And soustraction1 = 1 And division1 = 0 And multiplication1 = 0 Then
                                                                            operation = 2
                                                                            ja4.signe.Text = "-"
                                                                        Else

                                                                            If addition1 = 0 And soustraction1 = 0 And division1 = 1 And multiplication1 = 0 Then
                                                                                operation = 4
                                                                                ja4.signe.Text = ":"

                                                                            Else

                                                                                If addition1 = 0 And soustraction1 = 0 And division1 = 0 And multiplication1 = 1 Then
                                                                                    operation = 3
                                                                                    ja4.signe.Text = "X"

                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' The four names come from nom7 to nom10. nom7 also fills nom1 and the
                        ' first score label.
                        ja4.nom1.Text = nom7.Text
                        ja4.nomI.Text = nom7.Text
                        ja4.nomII.Text = nom8.Text
                        ja4.nomIII.Text = nom9.Text
                        ja4.nomIIII.Text = nom10.Text
                        ja4.nomscoreI.Text = nom7.Text
                        ja4.nomscoreII.Text = nom8.Text
                        ja4.nomscoreIII.Text = nom9.Text
                        ja4.nomscoreIIII.Text = nom10.Text

                        ' Blocks until ja4 closes.
                        ja4.ShowDialog()

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets langue to 3, niveau to 1 and both score counters before reading the file. A key that
    ''' does not read "1" leaves these defaults in place unless a handler fired by the assignments
    ''' below changes them.
    ''' </summary>
    Private Sub REGLAGES_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        langue = 3
        niveau = 1
        scorenom1 = 0
        scorepc1 = 0

        ' The focus is placed before the mode keys are read, so a mode handler fired below may
        ' move it to that mode's first name box.
        nom1.Select()
        ' A key counts as ticked only when its value is exactly "1". Any other value, including
        ' whatever lireINI returns for an absent key, sets Checked to False.
        Dim setting8 As String = lireINI("choix du mode", "seul")
        ' Setting Checked raises seul_CheckedChanged whenever the value actually changes, so
        ' loading also sets choixdumode, the background image and the visible name boxes.
        If setting8 = "1" Then seul.Checked = True Else seul.Checked = False

        Dim setting9 As String = lireINI("choix du mode", "a2")
        If setting9 = "1" Then a2.Checked = True Else a2.Checked = False

        Dim setting10 As String = lireINI("choix du mode", "a3")
        If setting10 = "1" Then a3.Checked = True Else a3.Checked = False

        Dim setting11 As String = lireINI("choix du mode", "a4")
        If setting11 = "1" Then a4.Checked = True Else a4.Checked = False

        ' A change here raises multiple_CheckedChanged, which keeps chiffremultiple in step with
        ' the loaded value.
        Dim setting12 As String = lireINI("multiple", "multiple")
        If setting12 = "1" Then multiple.Checked = True Else multiple.Checked = False

        Dim setting16 As String = lireINI("choix des operations", "addition")
        If setting16 = "1" Then addition.Checked = True Else addition.Checked = False

        Dim setting17 As String = lireINI("choix des operations", "soustraction")
        If setting17 = "1" Then soustraction.Checked = True Else soustraction.Checked = False

        Dim setting18 As String = lireINI("choix des operations", "division")
        If setting18 = "1" Then division.Checked = True Else division.Checked = False

        Dim setting19 As String = lireINI("choix des operations", "multiplication")
        If setting19 = "1" Then multiplication.Checked = True Else multiplication.Checked = False

        ' Ticking a language button runs its handler, so langue and every caption follow the saved
        ' choice. The keys are read in the order francais, allemand, anglais, italien.
        Dim setting1 As String = lireINI("langue", "francais")
        If setting1 = "1" Then RadioButton1.Checked = True Else RadioButton1.Checked = False

        Dim setting2 As String = lireINI("langue", "allemand")
        If setting2 = "1" Then RadioButton2.Checked = True Else RadioButton2.Checked = False

        Dim setting3 As String = lireINI("langue", "anglais")
        If setting3 = "1" Then RadioButton3.Checked = True Else RadioButton3.Checked = False

        Dim setting4 As String = lireINI("langue", "italien")
        If setting4 = "1" Then RadioButton4.Checked = True Else RadioButton4.Checked = False

        ' Loading a level key raises the matching niveau handler, which can replace the niveau
        ' value set at the start of Load.
        Dim setting5 As String = lireINI("niveau", "niveau1")
        If setting5 = "1" Then niveau1.Checked = True Else niveau1.Checked = False
        Dim setting6 As String = lireINI("niveau", "niveau2")
        If setting6 = "1" Then niveau2.Checked = True Else niveau2.Checked = False
        Dim setting7 As String = lireINI("niveau", "niveau3")
        If setting7 = "1" Then niveau3.Checked = True Else niveau3.Checked = False

        ' Assigning Text raises nom1_TextChanged, which writes the same value straight back to the
        ' file. The other name boxes behave the same way as they are filled.
        Dim prenom1 As String = lireINI("joueurs", "nom1")
        nom1.Text = prenom1
        Dim prenom2 As String = lireINI("joueurs", "nom2")
        nom2.Text = prenom2
        Dim prenom3 As String = lireINI("joueurs", "nom3")
        nom3.Text = prenom3
        Dim prenom4 As String = lireINI("joueurs", "nom4")
        nom4.Text = prenom4
        Dim prenom5 As String = lireINI("joueurs", "nom5")
        nom5.Text = prenom5
        Dim prenom6 As String = lireINI("joueurs", "nom6")
        nom6.Text = prenom6
        Dim prenom7 As String = lireINI("joueurs", "nom7")
        nom7.Text = prenom7
        Dim prenom8 As String = lireINI("joueurs", "nom8")
        nom8.Text = prenom8
        Dim prenom9 As String = lireINI("joueurs", "nom9")
        nom9.Text = prenom9
        Dim prenom10 As String = lireINI("joueurs", "nom10")
        nom10.Text = prenom10

        ' The multiplier is read last. Its assignment triggers nombre_TextChanged and rewrites the
        ' key, and the KeyPress filter does not apply to text set in code.
        Dim setting13 As String = lireINI("nombre", "nombre")

        nombre.Text = setting13


    End Sub

    ''' <summary>
    ''' Exits the program rather than just closing this form.
    ''' </summary>
    Private Sub anuler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles anuler.Click
        ' Cursor.Show raises the system display count, so the pointer becomes visible again if
        ' Cursor.Hide had lowered it.
        Cursor.Show()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' It writes nom3 on every keystroke, so the file follows the box without pressing Save.
    ''' </summary>
    Private Sub nom3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom3.TextChanged
        ' Also runs when Load fills nom3, so reading the file rewrites this key once.
        ecrireINI("joueurs", "nom3", nom3.Text)
    End Sub

    ''' <summary>
    ''' Shows the level choices, which exist only in this mode, and sets choixdumode to 1.
    ''' CheckedChanged fires on unchecking as well, so this code also runs when seul loses its tick,
    ''' and the final visible set depends on which mode handler runs last.
    ''' </summary>
    Private Sub seul_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles seul.CheckedChanged
        niveaux.Visible = True
        niveau1.Visible = True
        niveau2.Visible = True
        niveau3.Visible = True
        choixdumode = 1
        ' changerFond loads the image by a relative file name, so the file is looked up in the
        ' current working directory.
        changerFond("bonhommejrt.gif")
        ' Only nom1 stays visible, because Button1 reads only nom1 in this mode.
        nom1.Visible = True
        nom2.Visible = False
        nom3.Visible = False
        nom4.Visible = False
        nom5.Visible = False
        nom6.Visible = False
        nom7.Visible = False
        nom8.Visible = False
        nom9.Visible = False
        nom10.Visible = False
        ' Moves the focus to the only name box this mode uses.
        nom1.Select()



    End Sub

    ''' <summary>
    ''' Sets choixdumode to 2 and hides the level controls. It shows nom2 and nom3, the two boxes
    ''' Button1 copies into jeua2.
    ''' </summary>
    Private Sub a2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles a2.CheckedChanged
        niveaux.Visible = False
        niveau1.Visible = False
        niveau2.Visible = False
        niveau3.Visible = False
        choixdumode = 2
        changerFond("bonhommejvt.gif")
        nom1.Visible = False
        nom2.Visible = True
        nom3.Visible = True
        nom4.Visible = False
        nom5.Visible = False
        nom6.Visible = False
        nom7.Visible = False
        nom8.Visible = False
        nom9.Visible = False
        nom10.Visible = False
        nom2.Select()

    End Sub

    ''' <summary>
    ''' Sets choixdumode to 3 and shows nom4 to nom6, the boxes Button1 reads for jeua3.
    ''' </summary>
    Private Sub a3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles a3.CheckedChanged
        niveaux.Visible = False
        niveau1.Visible = False
        niveau2.Visible = False
        niveau3.Visible = False
        choixdumode = 3
        changerFond("bonhommejrvt.gif")
        nom1.Visible = False
        nom2.Visible = False
        nom3.Visible = False
        nom4.Visible = True
        nom5.Visible = True
        nom6.Visible = True
        nom7.Visible = False
        nom8.Visible = False
        nom9.Visible = False
        nom10.Visible = False
        nom4.Select()


    End Sub

    ''' <summary>
    ''' Sets choixdumode to 4 and shows nom7 to nom10, the boxes Button1 reads for jeua4.
    ''' </summary>
    Private Sub a4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles a4.CheckedChanged
        niveaux.Visible = False
        niveau1.Visible = False
        niveau2.Visible = False
        niveau3.Visible = False
        choixdumode = 4
        changerFond("bonhommejvbrt.gif")
        nom1.Visible = False
        nom2.Visible = False
        nom3.Visible = False
        nom4.Visible = False
        nom5.Visible = False
        nom6.Visible = False
        nom7.Visible = True
        nom8.Visible = True
        nom9.Visible = True
        nom10.Visible = True
        nom7.Select()

    End Sub

    ''' <summary>
    ''' Sets niveau without testing Checked, so it also runs when niveau1 loses its tick. In that
    ''' case the final value depends on which level handler runs last.
    ''' </summary>
    Private Sub niveau1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles niveau1.CheckedChanged

        niveau = 1

    End Sub

    ''' <summary>
    ''' Same pattern as niveau1_CheckedChanged, storing 2.
    ''' </summary>
    Private Sub niveau2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles niveau2.CheckedChanged

        niveau = 2


    End Sub

    ''' <summary>
    ''' Same pattern as niveau1_CheckedChanged, storing 3.
    ''' </summary>
    Private Sub niveau3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles niveau3.CheckedChanged

        niveau = 3

    End Sub

    ''' <summary>
    ''' Each click opens a new, non-modal aidef window, so several can be open at once. The pointer
    ''' is made visible for it.
    ''' </summary>
    Private Sub aide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles aide.Click
        Dim a As New aidef
        a.Show()
        Cursor.Show()
    End Sub

    ''' <summary>
    ''' Mirrors the tick into chiffremultiple as 1 or 0. Button1 reads multiple.Checked directly,
    ''' not this variable.
    ''' </summary>
    Private Sub multiple_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles multiple.CheckedChanged

        If multiple.Checked = True Then

            chiffremultiple = 1

        Else

            chiffremultiple = 0

        End If


    End Sub

    ''' <summary>
    ''' Digits, "." and Backspace pass through. Every other typed character is discarded by setting
    ''' Handled to True. With MaxLength 4, the box holds at most four characters, for example "12.5".
    ''' </summary>
    Private Sub nombre_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles nombre.KeyPress
        ' Setting Handled to True stops the TextBox from inserting the character. Pasted text and
        ' text set in code bypass this handler.
        If IsNumeric(e.KeyChar) = True Or e.KeyChar = "." Or e.KeyChar = ControlChars.Back Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on every activation, not just the first. Focus returns to nom1 each time the form
    ''' regains focus, replacing the box a mode handler selected.
    ''' </summary>
    Private Sub REGLAGES_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        l.Hide()
        nom1.Select()
    End Sub

    ''' <summary>
    ''' Runs for RadioButton1, saved under the key francais, and sets langue 3. The other language
    ''' handlers: RadioButton2 (allemand) sets 1, RadioButton3 (anglais) sets 2, and RadioButton4
    ''' (italien) sets 4.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' Relabels twenty controls. Button1 keeps no language state of its own, so only langue
        ' records the choice for other forms.
        langue = 3
        Button1.Text = "Jouer"
        Button2.Text = "Aide Vidéo"
        Button3.Text = "Enregistrer la configuration"
        anuler.Text = "Quitter"
        aide.Text = "Aide"
        GroupBox3.Text = "Langues"
        multiplicateur.Text = "Multiplicateur"
        GroupBox2.Text = "Choix des opérations"
        GroupBox1.Text = "Choix du mode"
        seul.Text = "Jouer contre l'ordinateur"
        a2.Text = "Jouer à 2   "
        a3.Text = "Jouer à 3   "
        a4.Text = "Jouer à 4   "
        niveau1.Text = "niveau débutant"
        niveau2.Text = "niveau moyen"
        niveau3.Text = "niveau fort"
        addition.Text = "addition"
        soustraction.Text = "soustraction"
        multiplication.Text = "multiplication"
        division.Text = "division"
    End Sub

    ''' <summary>
    ''' Relabels the same twenty controls as RadioButton1_CheckedChanged, in the same order. A
    ''' control added to the form needs a caption in all four language handlers.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged


        langue = 1
        Button1.Text = "spielen"
        Button2.Text = "Hilfe Video"
        Button3.Text = "Konfiguration speichern"
        anuler.Text = "zu verlassen"
        aide.Text = "Hilfe"
        GroupBox3.Text = "Sprachen"
        multiplicateur.Text = "Multiplikator"
        GroupBox2.Text = "Wahl der Operationen"
        GroupBox1.Text = "Wahl der Methode"
        seul.Text = "Gegen den Rechner spielen"
        a2.Text = "An 2 spielen   "
        a3.Text = "An 3 spielen   "
        a4.Text = "An 4 spielen   "
        niveau1.Text = "Anfänger Niveau"
        niveau2.Text = "durchschnittliches Niveau"
        niveau3.Text = "starkes Niveau"
        addition.Text = "Addierung"
        soustraction.Text = "Subtraktion"
        multiplication.Text = "Multiplikation"
        division.Text = "Division"
    End Sub

    ''' <summary>
    ''' Like the other language handlers, it does not test Checked, so it also runs when
    ''' RadioButton3 loses its tick.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        langue = 2
        Button1.Text = "play"
        Button2.Text = "Help Video"
        Button3.Text = "Save Configuration"
        anuler.Text = "To leave"
        aide.Text = "Help"
        GroupBox3.Text = "Languages"
        multiplicateur.Text = "Multiplier"
        GroupBox2.Text = "Choice of the operations"
        GroupBox1.Text = "Choice of the mode"
        seul.Text = "To play against the computer"
        a2.Text = "To play 2   "
        a3.Text = "To play 3   "
        a4.Text = "To play 4   "
        niveau1.Text = "initial level"
        niveau2.Text = "mean level"
        niveau3.Text = "strong level"
        addition.Text = "addition"
        soustraction.Text = "subtraction"
        multiplication.Text = "multiplication"
        division.Text = "division"
    End Sub

    ''' <summary>
    ''' Italian captions with langue 4. The captions set here stay until another language handler
    ''' runs.
    ''' </summary>
    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged

        langue = 4
        Button1.Text = "giocare"
        Button2.Text = "Aiuto Video"
        Button3.Text = "Salva configurazione"
        anuler.Text = "Lasciare"
        aide.Text = "Aiuto"
        GroupBox3.Text = "Lingue"
        multiplicateur.Text = "Moltiplicatore"
        GroupBox2.Text = "Scelta delle operazioni"
        GroupBox1.Text = "Scelta del modo"
        seul.Text = "Giocare contro l'elaboratore"
        a2.Text = "Giocare a 2   "
        a3.Text = "Giocare a 3   "
        a4.Text = "Giocare a 4   "
        niveau1.Text = "livello iniziale"
        niveau2.Text = "livello medio"
        niveau3.Text = "livello forte"
        addition.Text = "aggiunta"
        soustraction.Text = "sottrazione"
        multiplication.Text = "moltiplicazione"
        division.Text = "divisione"
    End Sub

    ''' <summary>
    ''' Saves only check states, each as "1" or "0", which matches the "1" test in Load. Names and
    ''' the multiplier are not written here because their TextChanged handlers already save them on
    ''' every change.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' All four mode keys are written, so the file always records which one was ticked when
        ' saving.
        If seul.Checked = True Then ecrireINI("choix du mode", "seul", "1") Else ecrireINI("choix du mode", "seul", "0")
        If a2.Checked = True Then ecrireINI("choix du mode", "a2", "1") Else ecrireINI("choix du mode", "a2", "0")
        If a3.Checked = True Then ecrireINI("choix du mode", "a3", "1") Else ecrireINI("choix du mode", "a3", "0")
        If a4.Checked = True Then ecrireINI("choix du mode", "a4", "1") Else ecrireINI("choix du mode", "a4", "0")


        If addition.Checked = True Then ecrireINI("choix des operations", "addition", "1") Else ecrireINI("choix des operations", "addition", "0")
        If soustraction.Checked = True Then ecrireINI("choix des operations", "soustraction", "1") Else ecrireINI("choix des operations", "soustraction", "0")
        If division.Checked = True Then ecrireINI("choix des operations", "division", "1") Else ecrireINI("choix des operations", "division", "0")
        If multiplication.Checked = True Then ecrireINI("choix des operations", "multiplication", "1") Else ecrireINI("choix des operations", "multiplication", "0")


        ' Each language key is written by its INI name: RadioButton1 is the francais key.
        If RadioButton1.Checked = True Then ecrireINI("langue", "francais", "1") Else ecrireINI("langue", "francais", "0")
        If RadioButton2.Checked = True Then ecrireINI("langue", "allemand", "1") Else ecrireINI("langue", "allemand", "0")
        If RadioButton3.Checked = True Then ecrireINI("langue", "anglais", "1") Else ecrireINI("langue", "anglais", "0")
        If RadioButton4.Checked = True Then ecrireINI("langue", "italien", "1") Else ecrireINI("langue", "italien", "0")


        ' Every level key is written even though the level controls are hidden outside solo mode.
        If niveau1.Checked = True Then ecrireINI("niveau", "niveau1", "1") Else ecrireINI("niveau", "niveau1", "0")
        If niveau2.Checked = True Then ecrireINI("niveau", "niveau2", "1") Else ecrireINI("niveau", "niveau2", "0")
        If niveau3.Checked = True Then ecrireINI("niveau", "niveau3", "1") Else ecrireINI("niveau", "niveau3", "0")

        ' The multiplier value itself is saved by nombre_TextChanged, so only the tick is written
        ' here.
        If multiple.Checked = True Then ecrireINI("multiple", "multiple", "1") Else ecrireINI("multiple", "multiple", "0")

    End Sub

    ''' <summary>
    ''' Every change rewrites the key, so clearing the box saves an empty name.
    ''' </summary>
    Private Sub nom1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom1.TextChanged
        ecrireINI("joueurs", "nom1", nom1.Text)
    End Sub

    Private Sub nom2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom2.TextChanged
        ecrireINI("joueurs", "nom2", nom2.Text)
    End Sub

    Private Sub nom4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom4.TextChanged
        ecrireINI("joueurs", "nom4", nom4.Text)
    End Sub

    Private Sub nom5_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom5.TextChanged
        ecrireINI("joueurs", "nom5", nom5.Text)
    End Sub

    Private Sub nom6_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom6.TextChanged
        ecrireINI("joueurs", "nom6", nom6.Text)
    End Sub

    Private Sub nom7_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom7.TextChanged
        ecrireINI("joueurs", "nom7", nom7.Text)
    End Sub

    Private Sub nom8_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom8.TextChanged
        ecrireINI("joueurs", "nom8", nom8.Text)
    End Sub

    Private Sub nom9_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom9.TextChanged
        ecrireINI("joueurs", "nom9", nom9.Text)
    End Sub

    Private Sub nom10_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nom10.TextChanged
        ecrireINI("joueurs", "nom10", nom10.Text)
    End Sub

    ''' <summary>
    ''' Saves whatever the box holds, including an empty value that Button1 would refuse. Button1
    ''' reads the box, not the file.
    ''' </summary>
    Private Sub nombre_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nombre.TextChanged
        ecrireINI("nombre", "nombre", nombre.Text)
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Process.Start with a bare file name opens it through the shell's associated program,
        ' looked up in the current directory. It throws if the file is missing or has no
        ' associated program.
        Process.Start("alvatrapc.wmv")
    End Sub

    ''' <summary>
    ''' Replaces the form's background with an image loaded from the given file, then releases the
    ''' previous image.
    ''' </summary>
    Private Sub changerFond(ByVal fichier As String)
        ' The old image is kept so it can be disposed after the form has switched to the new one.
        Dim ancien As System.Drawing.Image = Me.BackgroundImage
        ' Image.FromFile keeps the file open until the image is disposed. If the file is missing
        ' it throws, and the old background stays in place without being disposed.
        Me.BackgroundImage = System.Drawing.Image.FromFile(fichier)
        ' Disposing only after the swap means the form never points at a disposed image. On the
        ' first call there may be no previous image.
        If ancien IsNot Nothing Then ancien.Dispose()
    End Sub
End Class
