' Advances the hh:mm:ss text in timern2 by one second per tick, counting in valtimer, timerminute
' and timerheure.
Option Explicit On
Imports System.Media

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        valtimer += 1

        If min = 59 And sec = 59 Then
            timerheure += 1
            timerminute = 0
            min = "00"
            ' Leaves timerminute at -1 so that the 60-second rollover later in this same tick
            ' brings it back to 0.
            timerminute -= 1
            heure = timerheure.ToString
        End If

        ' Tests the previous second's text: after "09", valtimer reaches 10 and needs no leading
        ' zero.
        If sec > 8 Then
            sec = valtimer.ToString
        Else
            sec = "0" + valtimer.ToString
        End If

        If sec = 60 Then
            timerminute += 1
            valtimer = 0
            sec = "0" + valtimer.ToString
        End If

        If min <= 9 Then
            min = "0" + timerminute.ToString
        Else
            min = timerminute.ToString
        End If

        ' After "09", a timerminute of 10 gives "010" above, and this rewrites it as "10".
        If min = 10 Then
            min = timerminute.ToString
        End If

        timern2.Text = heure + ":" + min + ":" + sec
    End Sub
    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub
End Class
