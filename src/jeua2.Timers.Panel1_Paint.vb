' Each tick handler counts ticks in its own form fields and writes them into a label as
' hours:minutes:seconds. Timer1 feeds timern1 and Timer3 feeds timern3. Each compares its padded
' text parts with numbers between ticks.
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System
Imports System.Drawing.Printing

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        valtimer = valtimer + 1
        ' This check runs before the seconds are updated, so it fires when the label last read
        ' 59:59. Setting the minute count to -1 lets the 60-second rollover below bring it back to
        ' 0.
        If (min = 59 And sec = 59) Then
            timerheure += 1
            timerminute = 0
            min = "00"
            timerminute -= 1
            heure = timerheure.ToString
        End If
        ' This tests the previous seconds text, so padding stops once "09" has been shown.
        If sec > 8 Then
            sec = valtimer.ToString
        Else : sec = "0" + valtimer.ToString
        End If

        If sec = 60 Then
            timerminute += 1
            valtimer = 0
            sec = "0" + valtimer.ToString
        End If
        'minutes
        If min <= 9 Then
            min = "0" + timerminute.ToString
        Else
            min = timerminute.ToString
        End If
        ' If min was "09" and the count reaches 10, the line above gives "010". This turns it into
        ' "10".
        If min = 10 Then
            min = timerminute.ToString
        End If
        timern1.Text = heure + ":" + min + ":" + sec
    End Sub

    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick

        valtimer2 = valtimer2 + 1
        ' This is the same rollover as Timer1, applied to the second set of fields.
        If (min2 = 59 And sec2 = 59) Then
            timerheure2 += 1
            timerminute2 = 0
            min2 = "00"
            timerminute2 -= 1
            heure2 = timerheure2.ToString
        End If
        If sec2 > 8 Then
            sec2 = valtimer2.ToString
        Else : sec2 = "0" + valtimer2.ToString
        End If

        If sec2 = 60 Then
            timerminute2 += 1
            valtimer2 = 0
            sec2 = "0" + valtimer2.ToString
        End If
        'minutes
        If min2 <= 9 Then
            min2 = "0" + timerminute2.ToString
        Else
            min2 = timerminute2.ToString
        End If
        If min2 = 10 Then
            min2 = timerminute2.ToString
        End If
        timern3.Text = heure2 + ":" + min2 + ":" + sec2
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
