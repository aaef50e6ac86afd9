<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class calculseul
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.compteurtr2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.total = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.signe3 = New System.Windows.Forms.Label()
        Me.resultat3 = New System.Windows.Forms.TextBox()
        Me.chiffre6 = New System.Windows.Forms.Label()
        Me.chiffre5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.signe2 = New System.Windows.Forms.Label()
        Me.resultat2 = New System.Windows.Forms.TextBox()
        Me.chiffre4 = New System.Windows.Forms.Label()
        Me.chiffre3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.signe1 = New System.Windows.Forms.Label()
        Me.resultat1 = New System.Windows.Forms.TextBox()
        Me.chiffre2 = New System.Windows.Forms.Label()
        Me.chiffre1 = New System.Windows.Forms.Label()
        Me.quitter = New System.Windows.Forms.Button()
        Me.m1 = New System.Windows.Forms.Label()
        Me.m2 = New System.Windows.Forms.Label()
        Me.m3 = New System.Windows.Forms.Label()
        Me.m4 = New System.Windows.Forms.Label()
        Me.m5 = New System.Windows.Forms.Label()
        Me.m6 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.erreurcalcul = New System.Windows.Forms.Label()
        Me.erreur = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'compteurtr2
        '
        Me.compteurtr2.BackColor = System.Drawing.Color.Transparent
        Me.compteurtr2.Location = New System.Drawing.Point(24, 264)
        Me.compteurtr2.Name = "compteurtr2"
        Me.compteurtr2.Size = New System.Drawing.Size(80, 24)
        Me.compteurtr2.TabIndex = 98
        Me.compteurtr2.Visible = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(112, 219)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 24)
        Me.Button1.TabIndex = 97
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'total
        '
        Me.total.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.total.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.total.Location = New System.Drawing.Point(304, 219)
        Me.total.Name = "total"
        Me.total.Size = New System.Drawing.Size(40, 26)
        Me.total.TabIndex = 96
        Me.total.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(184, 224)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 16)
        Me.Label3.TabIndex = 95
        Me.Label3.Text = "somme résultats="
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(384, 120)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 16)
        Me.Label6.TabIndex = 94
        Me.Label6.Text = "résultat 3 ="
        '
        'signe3
        '
        Me.signe3.BackColor = System.Drawing.Color.Transparent
        Me.signe3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.signe3.Location = New System.Drawing.Point(392, 88)
        Me.signe3.Name = "signe3"
        Me.signe3.Size = New System.Drawing.Size(56, 16)
        Me.signe3.TabIndex = 93
        Me.signe3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'resultat3
        '
        Me.resultat3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.resultat3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.resultat3.Location = New System.Drawing.Point(464, 115)
        Me.resultat3.Name = "resultat3"
        Me.resultat3.Size = New System.Drawing.Size(40, 26)
        Me.resultat3.TabIndex = 92
        Me.resultat3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chiffre6
        '
        Me.chiffre6.BackColor = System.Drawing.Color.Transparent
        Me.chiffre6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre6.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre6.Location = New System.Drawing.Point(472, 83)
        Me.chiffre6.Name = "chiffre6"
        Me.chiffre6.Size = New System.Drawing.Size(32, 24)
        Me.chiffre6.TabIndex = 91
        Me.chiffre6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chiffre5
        '
        Me.chiffre5.BackColor = System.Drawing.Color.Transparent
        Me.chiffre5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre5.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre5.Location = New System.Drawing.Point(472, 51)
        Me.chiffre5.Name = "chiffre5"
        Me.chiffre5.Size = New System.Drawing.Size(32, 24)
        Me.chiffre5.TabIndex = 90
        Me.chiffre5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(216, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 89
        Me.Label2.Text = "résultat 2 ="
        '
        'signe2
        '
        Me.signe2.BackColor = System.Drawing.Color.Transparent
        Me.signe2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.signe2.Location = New System.Drawing.Point(240, 88)
        Me.signe2.Name = "signe2"
        Me.signe2.Size = New System.Drawing.Size(48, 16)
        Me.signe2.TabIndex = 88
        Me.signe2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'resultat2
        '
        Me.resultat2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.resultat2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.resultat2.Location = New System.Drawing.Point(304, 115)
        Me.resultat2.Name = "resultat2"
        Me.resultat2.Size = New System.Drawing.Size(40, 26)
        Me.resultat2.TabIndex = 87
        Me.resultat2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chiffre4
        '
        Me.chiffre4.BackColor = System.Drawing.Color.Transparent
        Me.chiffre4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre4.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre4.Location = New System.Drawing.Point(312, 83)
        Me.chiffre4.Name = "chiffre4"
        Me.chiffre4.Size = New System.Drawing.Size(32, 24)
        Me.chiffre4.TabIndex = 86
        Me.chiffre4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chiffre3
        '
        Me.chiffre3.BackColor = System.Drawing.Color.Transparent
        Me.chiffre3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre3.Location = New System.Drawing.Point(312, 51)
        Me.chiffre3.Name = "chiffre3"
        Me.chiffre3.Size = New System.Drawing.Size(32, 24)
        Me.chiffre3.TabIndex = 85
        Me.chiffre3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(40, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 84
        Me.Label1.Text = "résultat 1 ="
        '
        'signe1
        '
        Me.signe1.BackColor = System.Drawing.Color.Transparent
        Me.signe1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.signe1.Location = New System.Drawing.Point(64, 83)
        Me.signe1.Name = "signe1"
        Me.signe1.Size = New System.Drawing.Size(48, 16)
        Me.signe1.TabIndex = 83
        Me.signe1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'resultat1
        '
        Me.resultat1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.resultat1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.resultat1.Location = New System.Drawing.Point(128, 115)
        Me.resultat1.Name = "resultat1"
        Me.resultat1.Size = New System.Drawing.Size(40, 26)
        Me.resultat1.TabIndex = 82
        Me.resultat1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chiffre2
        '
        Me.chiffre2.BackColor = System.Drawing.Color.Transparent
        Me.chiffre2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre2.Location = New System.Drawing.Point(136, 83)
        Me.chiffre2.Name = "chiffre2"
        Me.chiffre2.Size = New System.Drawing.Size(32, 24)
        Me.chiffre2.TabIndex = 81
        Me.chiffre2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chiffre1
        '
        Me.chiffre1.BackColor = System.Drawing.Color.Transparent
        Me.chiffre1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chiffre1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chiffre1.Location = New System.Drawing.Point(136, 51)
        Me.chiffre1.Name = "chiffre1"
        Me.chiffre1.Size = New System.Drawing.Size(32, 24)
        Me.chiffre1.TabIndex = 80
        Me.chiffre1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'quitter
        '
        Me.quitter.BackColor = System.Drawing.Color.Transparent
        Me.quitter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quitter.Location = New System.Drawing.Point(376, 219)
        Me.quitter.Name = "quitter"
        Me.quitter.Size = New System.Drawing.Size(80, 24)
        Me.quitter.TabIndex = 99
        Me.quitter.Text = "Quitter"
        Me.quitter.UseVisualStyleBackColor = False
        '
        'm1
        '
        Me.m1.BackColor = System.Drawing.Color.Transparent
        Me.m1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m1.Location = New System.Drawing.Point(80, 51)
        Me.m1.Name = "m1"
        Me.m1.Size = New System.Drawing.Size(64, 24)
        Me.m1.TabIndex = 102
        Me.m1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm2
        '
        Me.m2.BackColor = System.Drawing.Color.Transparent
        Me.m2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m2.Location = New System.Drawing.Point(80, 83)
        Me.m2.Name = "m2"
        Me.m2.Size = New System.Drawing.Size(64, 24)
        Me.m2.TabIndex = 103
        Me.m2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm3
        '
        Me.m3.BackColor = System.Drawing.Color.Transparent
        Me.m3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m3.Location = New System.Drawing.Point(256, 51)
        Me.m3.Name = "m3"
        Me.m3.Size = New System.Drawing.Size(64, 24)
        Me.m3.TabIndex = 104
        Me.m3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm4
        '
        Me.m4.BackColor = System.Drawing.Color.Transparent
        Me.m4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m4.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m4.Location = New System.Drawing.Point(256, 84)
        Me.m4.Name = "m4"
        Me.m4.Size = New System.Drawing.Size(64, 24)
        Me.m4.TabIndex = 105
        Me.m4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm5
        '
        Me.m5.BackColor = System.Drawing.Color.Transparent
        Me.m5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m5.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m5.Location = New System.Drawing.Point(416, 51)
        Me.m5.Name = "m5"
        Me.m5.Size = New System.Drawing.Size(64, 24)
        Me.m5.TabIndex = 106
        Me.m5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'm6
        '
        Me.m6.BackColor = System.Drawing.Color.Transparent
        Me.m6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m6.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.m6.Location = New System.Drawing.Point(416, 83)
        Me.m6.Name = "m6"
        Me.m6.Size = New System.Drawing.Size(64, 24)
        Me.m6.TabIndex = 107
        Me.m6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'erreurcalcul
        '
        Me.erreurcalcul.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.erreurcalcul.Location = New System.Drawing.Point(22, 9)
        Me.erreurcalcul.Name = "erreurcalcul"
        Me.erreurcalcul.Size = New System.Drawing.Size(488, 240)
        Me.erreurcalcul.TabIndex = 108
        Me.erreurcalcul.Text = "Erreur de calcul, recommencer..."
        Me.erreurcalcul.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'erreur
        '
        Me.erreur.Location = New System.Drawing.Point(232, 264)
        Me.erreur.Name = "erreur"
        Me.erreur.Size = New System.Drawing.Size(72, 24)
        Me.erreur.TabIndex = 109
        Me.erreur.Text = "OK"
        '
        'calculseul
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(536, 302)
        Me.ControlBox = False
        Me.Controls.Add(Me.erreur)
        Me.Controls.Add(Me.erreurcalcul)
        Me.Controls.Add(Me.m6)
        Me.Controls.Add(Me.m5)
        Me.Controls.Add(Me.m4)
        Me.Controls.Add(Me.m3)
        Me.Controls.Add(Me.m2)
        Me.Controls.Add(Me.m1)
        Me.Controls.Add(Me.quitter)
        Me.Controls.Add(Me.compteurtr2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.total)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.signe3)
        Me.Controls.Add(Me.resultat3)
        Me.Controls.Add(Me.chiffre6)
        Me.Controls.Add(Me.chiffre5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.signe2)
        Me.Controls.Add(Me.resultat2)
        Me.Controls.Add(Me.chiffre4)
        Me.Controls.Add(Me.chiffre3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.signe1)
        Me.Controls.Add(Me.resultat1)
        Me.Controls.Add(Me.chiffre2)
        Me.Controls.Add(Me.chiffre1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "calculseul"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OPERATIONS A REALISER"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents compteurtr2 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents total As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents signe3 As System.Windows.Forms.Label
    Friend WithEvents resultat3 As System.Windows.Forms.TextBox
    Friend WithEvents chiffre6 As System.Windows.Forms.Label
    Friend WithEvents chiffre5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents signe2 As System.Windows.Forms.Label
    Friend WithEvents resultat2 As System.Windows.Forms.TextBox
    Friend WithEvents chiffre4 As System.Windows.Forms.Label
    Friend WithEvents chiffre3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents signe1 As System.Windows.Forms.Label
    Friend WithEvents resultat1 As System.Windows.Forms.TextBox
    Friend WithEvents chiffre2 As System.Windows.Forms.Label
    Friend WithEvents chiffre1 As System.Windows.Forms.Label
    Friend WithEvents quitter As System.Windows.Forms.Button
    Friend WithEvents m1 As System.Windows.Forms.Label
    Friend WithEvents m2 As System.Windows.Forms.Label
    Friend WithEvents m3 As System.Windows.Forms.Label
    Friend WithEvents m4 As System.Windows.Forms.Label
    Friend WithEvents m5 As System.Windows.Forms.Label
    Friend WithEvents m6 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents erreurcalcul As System.Windows.Forms.Label
    Friend WithEvents erreur As System.Windows.Forms.Button
End Class
