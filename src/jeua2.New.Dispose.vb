' Windows Forms form that builds its controls on construction and releases its component container
' when disposed.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Dim _mouseDown As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on explicit disposal, never from a finalizer call
        ' where disposing is false.
        If disposing Then
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents Panel1 As System.Windows.Forms.Panel
End Class
