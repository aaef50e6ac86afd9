' Lays out one game screen and deals its triangle pieces at random, finding each piece by building
' a name of the form triangleN_M and searching Panel1's controls for it. Load resets the shared
' time strings and stop flag, arranges a base strip near the bottom with timer and counter boxes
' to its left and four name/score rows to its right, then places one disabled piece at the centre
' and five distinct pieces on the strip. Activated runs calcula4 once each time the active flag is
' raised. The MouseDown handlers only set the shared _mouseDown flag on a left press.
Partial Public Class jeua4
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs on every activation, including the first one after Load. The flag is cleared before
	''' calcula4 is called, so calcula4 runs once per time active is set to 1, even though Activated
	''' fires again whenever the form regains focus.
	''' </summary>
	Private Sub jeua4_Activated(sender As Object, e As EventArgs) Handles Me.Activated
		' Forces an immediate repaint, so the current layout is drawn before any calculation
		' starts.
		Me.Refresh()
		If active = 1 Then
			active = 0
			calcula4()
		End If
		' jvrb is hidden on every activation, whether or not calcula4 ran.
		jvrb.Hide()
	End Sub

	''' <summary>
	''' Order matters here: socle1 is sized first because the timer, counter, signe and score boxes
	''' are all measured from it, and nom1 is measured from timern1. Piece placement comes last and
	''' depends only on the form's size.
	''' </summary>
	Private Sub jeua4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Lets pending window messages be processed before the layout work starts.
        Application.DoEvents()


        ' heure to heure4 go back to the string "0" and stopprogramme to 0 each time the form
        ' loads, so values from an earlier load do not carry over.
        heure = "0"
		heure2 = "0"
		heure3 = "0"
		heure4 = "0"
		stopprogramme = 0

		' Panel1 is made 200 pixels wider and taller than the form and pushed behind everything
		' else; it is the container searched for every triangle piece below.
		Panel1.Top = Me.Top - 100
		Panel1.Left = Me.Left - 100
		Panel1.Height = Me.Height + 200
		Panel1.Width = Me.Width + 200
		Panel1.SendToBack()

		' The strip is 15 pixels taller than triangle7_3 and its top sits 110 pixels above the
		' form's bottom edge, so pieces placed later at Height - 105 start 5 pixels inside it.
		socle1.Height = triangle7_3.Height + 15
		socle1.Width = 340
		socle1.Top = Me.Height - 110
		' Centred: for an 800-pixel-wide form, Left = 400 - 170 = 230, so the strip spans 230 to
		' 570.
		socle1.Left = Me.Width / 2 - socle1.Width / 2
		socle1.Visible = True

		'la position du timer1,2,3,et4
		timern1.Height = socle1.Height / 4
		' Each timer box is a quarter of the strip's height and 80 wide, flush against the strip's
		' left edge, stacked at 0, 1, 2 and 3 quarters. The division yields a Double that is
		' rounded back to whole pixels: a 65-pixel strip gives 16.25, stored as 16, so rows start
		' at +0, +16, +32 and +48 and leave one pixel spare.
		timern1.Width = 80
		timern1.Left = socle1.Left - 80
		timern1.Top = socle1.Top

		timern2.Height = socle1.Height / 4
		timern2.Width = 80
		timern2.Left = socle1.Left - 80
		timern2.Top = socle1.Top + timern2.Height

		timern3.Height = socle1.Height / 4
		timern3.Width = 80
		timern3.Left = socle1.Left - 80
		timern3.Top = socle1.Top + 2 * timern3.Height

		timern4.Height = socle1.Height / 4
		timern4.Width = 80
		timern4.Left = socle1.Left - 80
		timern4.Top = socle1.Top + 3 * timern4.Height

		'le compteur 
		compteur.Height = socle1.Height / 2
		' Half the strip's height, pushed down by its own height into the strip's lower half, 100
		' pixels left of the timer column; at width 40 it leaves a 60-pixel gap before the timers.
		compteur.Width = 40
		compteur.Top = socle1.Top + compteur.Height
		compteur.Left = timern1.Left - 100
		' The text is taken from compteurtriangle before that value is reset to 0 at the end of
		' this method, so the label shows the earlier count.
		compteur.Text = compteurtriangle

		'le signe 
		signe.Height = socle1.Height
		' signe fills the strip's full height right beside it, and the name and score columns are
		' measured from signe's right edge.
		signe.Width = 50
		signe.Top = socle1.Top
		signe.Left = socle1.Left + socle1.Width


		'nom1
		nom1.Top = socle1.Top
		' nom1 spans the 140 pixels ending exactly at the timer column and takes the top half,
		' directly above the counter, so the two do not overlap.
		nom1.Left = timern1.Left - 140
		nom1.Height = socle1.Height / 2
		nom1.Width = 140
		nom1.Visible = True

		' Four name rows, 130 wide, stack right of signe; each Top adds nomscoreI.Height, which
		' equals every row's height since all four get the same quarter.
		nomscoreI.Top = socle1.Top
		nomscoreI.Left = signe.Left + signe.Width
		nomscoreI.Width = 130
		nomscoreI.Height = socle1.Height / 4
		nomscoreII.Top = nomscoreI.Top + nomscoreI.Height
		nomscoreII.Left = signe.Left + signe.Width
		nomscoreII.Width = 130
		nomscoreII.Height = socle1.Height / 4
		nomscoreIII.Top = nomscoreII.Top + nomscoreI.Height
		nomscoreIII.Left = signe.Left + signe.Width
		nomscoreIII.Width = 130
		nomscoreIII.Height = socle1.Height / 4
		nomscoreIIII.Top = nomscoreIII.Top + nomscoreI.Height
		nomscoreIIII.Left = signe.Left + signe.Width
		nomscoreIIII.Width = 130
		nomscoreIIII.Height = socle1.Height / 4

		' Score boxes, 60 wide, sit right of the name column. Their Tops mix nomscoreI/II heights
		' and earlier Tops, but every one resolves to the same quarter steps, so each score box
		' lines up with its name row.
		scoreI.Top = socle1.Top
		scoreI.Left = nomscoreI.Left + nomscoreI.Width
		scoreI.Width = 60
		scoreI.Height = socle1.Height / 4

		scoreII.Top = nomscoreI.Top + nomscoreII.Height
		scoreII.Left = nomscoreI.Left + nomscoreI.Width
		scoreII.Width = 60
		scoreII.Height = socle1.Height / 4

		scoreIII.Top = nomscoreII.Top + nomscoreII.Height
		scoreIII.Left = nomscoreI.Left + nomscoreI.Width
		scoreIII.Width = 60
		scoreIII.Height = socle1.Height / 4

		scoreIIII.Top = nomscoreIII.Top + nomscoreII.Height
		scoreIIII.Left = nomscoreI.Left + nomscoreI.Width
		scoreIIII.Width = 60
		scoreIIII.Height = socle1.Height / 4

		nomscoreI.Visible = True
		nomscoreII.Visible = True
		nomscoreIII.Visible = True
		nomscoreIIII.Visible = True
		scoreI.Visible = True
		scoreII.Visible = True
		scoreIII.Visible = True
		scoreIIII.Visible = True

		' scorepc, scorenom and nomI to nomIIII all share one spot 60 pixels left of nom1 at its
		' top and so overlap; only their positions are set here, not their size or visibility.
		scorepc.Top = nom1.Top
		scorepc.Left = nom1.Left - 60

		scorenom.Top = nom1.Top
		scorenom.Left = nom1.Left - 60

		'-----------les noms
		nomI.Top = nom1.Top
		nomI.Left = scorenom.Left

		nomII.Top = nom1.Top
		nomII.Left = scorenom.Left

		nomIII.Top = nom1.Top
		nomIII.Left = scorenom.Left

		nomIIII.Top = nom1.Top
		nomIIII.Left = scorenom.Left

		' Confines the mouse pointer to the form's client area, converted to screen coordinates as
		' Cursor.Clip requires; the clip remains until Cursor.Clip is set again.
		Cursor.Clip = RectangleToScreen(ClientRectangle)

		Timer1.Enabled = True


		' Rnd returns a value in [0, 1), so Int(61 * Rnd() + 1) is a whole number from 1 to 61 and
		' Int(6 * Rnd() + 1) one from 1 to 6; with 12 and 4 the name built is triangle12_4.
		Randomize()
		myvalue = Int((61 * Rnd()) + 1)
		myvalue2 = Int((6 * Rnd()) + 1)
		concat = "triangle" + myvalue.ToString + "_" + myvalue2.ToString


        ' Each search walks Panel1's direct children by name; a name with no matching control is
        ' skipped. The centre piece's bottom edge lands on the form's vertical midpoint, and it is
        ' disabled, so it takes no mouse input.
        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ctrl.Top = (Me.Height / 2) - ctrl.Height
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)
                ctrl.Visible = True
                ctrl.Enabled = False
            End If
        Next

		' Each strip number is redrawn until it differs from the centre number and every strip
		' number drawn before it. With at most five values excluded out of 61 the loop ends after
		' a few tries on average. Only the number is compared, so no variant of the centre's
		' number ever appears on the strip.
		Randomize()
		myvalue3 = Int(61 * Rnd() + 1)
		While (myvalue3 = myvalue)
			myvalue3 = Int(61 * Rnd() + 1)
		End While
		' Only the _1 variant is shown and brought in front of the strip. It takes the leftmost of
		' five slots whose centres lie 130 and 65 pixels left of the form's middle, at the middle,
		' and 65 and 130 to the right.
		concat = "triangle" + myvalue3.ToString + "_1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat Then
                ctrl.Top = Me.Height - 105
                ' For an 800-pixel form and a 60-pixel piece, Left = 400 - 30 - 130 = 240, so the
                ' piece spans 240 to 300 with its centre 130 left of 400.
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        ' Variants _2 to _6 of the same number are moved onto the same slot, but their visibility
        ' and stacking order are left as they were.
        For i = 2 To 6
            concat2 = "triangle" + myvalue3.ToString + "_" + i.ToString

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat2 Then

                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 130
                End If
            Next
        Next

		Randomize()
		' Second strip number, kept apart from the centre and the first strip number; its pieces
		' go 65 pixels left of centre.
		myvalue4 = Int(61 * Rnd() + 1)
		While (myvalue4 = myvalue) Or (myvalue4 = myvalue3)
			myvalue4 = Int(61 * Rnd() + 1)
		End While
		concat3 = "triangle" + myvalue4.ToString + "_1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat3 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6
            concat4 = "triangle" + myvalue4.ToString + "_" + i.ToString

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat4 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) - 65
                End If
            Next
        Next

		Randomize()
		' Third strip number, checked against all three earlier numbers; its pieces sit centred on
		' the form's middle.
		myvalue5 = Int(61 * Rnd() + 1)
		While (myvalue5 = myvalue) Or (myvalue5 = myvalue3) Or (myvalue5 = myvalue4)
			myvalue5 = Int(61 * Rnd() + 1)
		End While
		concat5 = "triangle" + myvalue5.ToString + "_1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat5 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6
            concat6 = "triangle" + myvalue5.ToString + "_" + i.ToString

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat6 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2)
                End If
            Next
        Next

		Randomize()
		' Fourth strip number, kept apart from all four earlier ones; its slot is 65 pixels right
		' of centre.
		myvalue6 = Int(61 * Rnd() + 1)
		While (myvalue6 = myvalue) Or (myvalue6 = myvalue3) Or (myvalue6 = myvalue4) Or (myvalue6 = myvalue5)
			myvalue6 = Int(61 * Rnd() + 1)
		End While
		concat7 = "triangle" + myvalue6.ToString + "_1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat7 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 65
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6
            concat8 = "triangle" + myvalue6.ToString + "_" + i.ToString

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat8 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 65
                End If
            Next
        Next

		Randomize()
		' Last strip number, distinct from all five earlier ones; with the 60-pixel example its
		' piece ends at 400 + 160 = 560, inside the strip's right end at 570.
		myvalue7 = Int(61 * Rnd() + 1)
		While (myvalue7 = myvalue) Or (myvalue7 = myvalue3) Or (myvalue7 = myvalue4) Or (myvalue7 = myvalue5) Or (myvalue7 = myvalue6)

			myvalue7 = Int(61 * Rnd() + 1)
		End While
		concat9 = "triangle" + myvalue7.ToString + "_1"

        For Each ctrl In Panel1.Controls
            If ctrl.Name = concat9 Then
                ctrl.Top = Me.Height - 105
                ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 130
                ctrl.Visible = True
                ctrl.BringToFront()
            End If
        Next

        For i = 2 To 6
            concat10 = "triangle" + myvalue7.ToString + "_" + i.ToString

            For Each ctrl In Panel1.Controls
                If ctrl.Name = concat10 Then
                    ctrl.Top = Me.Height - 105
                    ctrl.Left = (Me.Width / 2) - (ctrl.Width / 2) + 130
                End If
            Next
        Next

		' The counter is zeroed only after compteur has displayed its previous value, and
		' couleurfenetre is set to 1.
		compteurtriangle = 0
		couleurfenetre = 1
	End Sub


	''' <summary>
	''' One handler per piece control from triangle1_1 to triangle9_6, nine numbers with six
	''' variants each. All of them do the same thing and share one flag, so a press on any of these
	''' pieces is recorded without saying which piece it was.
	''' </summary>
	Private Sub triangle1_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_1.MouseDownEvent

		' The ActiveX event reports the mouse button as a number, and 1 is the left button; right
		' or middle presses leave the flag unchanged.
		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle1_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle1_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle1_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle1_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle1_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle1_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	''' <summary>
	''' Same left-press check for the triangle2 pieces; none of these handlers ever sets the flag
	''' back to False.
	''' </summary>
	Private Sub triangle2_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle2_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle2_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle2_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle2_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle2_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle2_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle3_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle3_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle4_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle4_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle5_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle5_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle6_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle6_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	''' <summary>
	''' triangle7 handlers match the rest, including triangle7_3, whose height also sizes the base
	''' strip in Load.
	''' </summary>
	Private Sub triangle7_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle7_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle7_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle7_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle7_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle7_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle7_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle8_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle8_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle9_1_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_1.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle9_2_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_2.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle9_3_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_3.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle9_4_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_4.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	Private Sub triangle9_5_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_5.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
	''' <summary>
	''' The centre piece is disabled in Load, so when it is one of triangle1_1 to triangle9_6 its
	''' handler stays silent; strip pieces with those names can still set the flag.
	''' </summary>
	Private Sub triangle9_6_MouseDownEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle9_6.MouseDownEvent

		If e.button = 1 Then
			_mouseDown = True
		End If
	End Sub
End Class
