' Windows Forms form that builds its controls when constructed and releases its components
' container only on explicit disposal.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private _mouseDown As Boolean = False

    Public WithEvents Panel1 As System.Windows.Forms.Panel

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are freed only when disposing is true; the base form's disposal runs
        ' either way.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
