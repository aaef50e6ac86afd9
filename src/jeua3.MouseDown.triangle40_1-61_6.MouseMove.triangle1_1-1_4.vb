Option Strict Off
Option Explicit On

Partial Public Class jeua3
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Arms dragging on a left-button press, where the button value is 1. Every press handler from
    ''' triangle40_1 to triangle61_6 has the same body: none checks which piece was pressed or
    ''' records where the press happened, and any other button value leaves the flag unchanged.
    ''' </summary>
    Private Sub triangle40_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle40_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle40_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle41_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle41_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle42_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle42_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle43_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle43_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle44_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle44_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle45_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle45_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle46_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle46_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle47_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle47_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle48_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle48_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle49_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle49_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle50_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle50_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle51_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle51_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle52_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle52_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle53_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle53_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle54_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle54_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle55_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle55_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle56_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle56_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle57_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle57_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle58_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle58_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle59_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle59_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle60_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle60_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_1_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_1.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_2_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_2.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_3_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_3.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_4_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_4.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_5_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_5.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub

    Private Sub triangle61_6_MouseDownEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseDownEvent) Handles triangle61_6.MouseDownEvent
        If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
            _mouseDown = True
        End If
    End Sub


    ''' <summary>
    ''' Drags triangle1_1 while the left button is held and the shared flag is set. Three placement
    ''' rules are tried in order: top edge, then left edge, then free movement. A piece near both
    ''' edges is therefore handled by the top rule alone.
    ''' </summary>
    Private Sub triangle1_1_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_1.MouseMoveEvent
        With triangle1_1
            ' Runs on every move event over the piece, before the button and flag checks, so
            ' merely hovering over a piece also raises it above the others.
            .BringToFront()
            ' This is an equality test with 1 rather than a bit test, so a move reported with
            ' another button held along with the left one does not drag.
            If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
                ' The flag is set by the press handlers of the triangle40 to triangle61 pieces.
                ' Because it is a single form field, a press on any of those arms dragging here
                ' too.
                If _mouseDown Then
                    ' Compares the piece's Top with Panel1's top edge plus one pixel: this rule
                    ' applies while the piece's Top is 1 or less.
                    If (.Top <= 1) Then
                        ' Read fresh from Control.MousePosition on every event instead of from the
                        ' event arguments, in screen coordinates, and converted to Panel1's.
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        ' In this rule only X follows the cursor, while Y ignores it.
                        formNewPos.X = MouseNewPos.X
                        ' Y grows by one from the piece's own Top, not from the cursor, so each move
                        ' event while this rule holds pushes the piece one pixel down. From Top 0
                        ' the first step gives Y = 1 and the next gives Y = 2.
                        formNewPos.Y = .Top + 1
                        ' The whole Point is assigned at once, so X and Y change together in a
                        ' single relocation.
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    ElseIf (.Left <= 10) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        ' Mirror of the top rule: X steps one pixel right from the piece's own Left
                        ' on every event, while Y follows the cursor.
                        formNewPos.X = .Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    Else
                        ' Free movement: both coordinates come straight from the cursor position,
                        ' with no offset for where on the piece the press happened.
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        ' Refresh invalidates the form and immediately repaints it along with its
                        ' child controls. It is called both before and after the bookkeeping here,
                        ' so this rule costs two full repaints per move event.
                        Refresh()
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same drag rules as triangle1_1, but with a one-pixel left margin and a single Refresh placed
    ''' after the bookkeeping.
    ''' </summary>
    Private Sub triangle1_2_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_2.MouseMoveEvent
        With triangle1_2
            .BringToFront()
            If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
                If _mouseDown Then
                    If (.Top <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        formNewPos.X = MouseNewPos.X
                        ' The one-pixel step continues from this piece's own position.
                        formNewPos.Y = .Top + 1
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    ElseIf (.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        ' Steps X one pixel right from this piece's own Left, while Y
                        ' follows the cursor.
                        formNewPos.X = .Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                        ' The only repaint in this handler, and it happens only under the
                        ' free-movement rule. The edge rules rely on the Location change alone.
                        Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Behaves exactly like the triangle1_2 handler. A change to the drag rules has to be repeated
    ''' in each of the four move handlers, since none of them shares code.
    ''' </summary>
    Private Sub triangle1_3_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_3.MouseMoveEvent
        With triangle1_3
            .BringToFront()
            If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
                If _mouseDown Then
                    If (.Top <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = .Top + 1
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    ElseIf (.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        formNewPos.X = .Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Behaves exactly like the triangle1_2 and triangle1_3 handlers, including the one-pixel
    ''' margins and the single Refresh.
    ''' </summary>
    Private Sub triangle1_4_MouseMoveEvent(ByVal eventSender As Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseMoveEvent) Handles triangle1_4.MouseMoveEvent
        With triangle1_4
            .BringToFront()
            If eventArgs.button = 1 Then  'on appuie sur le bouton gauche de la souris
                If _mouseDown Then
                    If (.Top <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = .Top + 1
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    ElseIf (.Left <= 1) Then
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1

                        formNewPos.X = .Left + 1
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                    Else
                        MouseNewPos = Panel1.PointToClient(MousePosition) 'position de la souris dans Panel1
                        formNewPos.X = MouseNewPos.X
                        formNewPos.Y = MouseNewPos.Y
                        .Location = formNewPos
                        formPos = formNewPos  'met la variable a jour
                        MouseCurrentPos = MouseNewPos
                        Refresh()
                    End If
                End If
            End If
        End With
    End Sub

End Class
