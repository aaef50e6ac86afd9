<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fin_partie
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nom As System.Windows.Forms.Label
    Friend WithEvents point2 As System.Windows.Forms.Label
    Friend WithEvents point As System.Windows.Forms.Label
    Friend WithEvents nom2 As System.Windows.Forms.Label
    Friend WithEvents nom3 As System.Windows.Forms.Label
    Friend WithEvents nom4 As System.Windows.Forms.Label
    Friend WithEvents point3 As System.Windows.Forms.Label
    Friend WithEvents point4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents temps4 As System.Windows.Forms.Label
    Friend WithEvents temps3 As System.Windows.Forms.Label
    Friend WithEvents temps2 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents temps1 As System.Windows.Forms.Label

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fin_partie))
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nom = New System.Windows.Forms.Label()
        Me.point2 = New System.Windows.Forms.Label()
        Me.point = New System.Windows.Forms.Label()
        Me.nom2 = New System.Windows.Forms.Label()
        Me.nom3 = New System.Windows.Forms.Label()
        Me.nom4 = New System.Windows.Forms.Label()
        Me.point3 = New System.Windows.Forms.Label()
        Me.point4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.temps4 = New System.Windows.Forms.Label()
        Me.temps3 = New System.Windows.Forms.Label()
        Me.temps2 = New System.Windows.Forms.Label()
        Me.temps1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.Transparent
        Me.Button2.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(195, 217)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(64, 24)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "ok"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(144, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Résultats de la partie"
        '
        'nom
        '
        Me.nom.BackColor = System.Drawing.Color.Transparent
        Me.nom.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom.Location = New System.Drawing.Point(80, 88)
        Me.nom.Name = "nom"
        Me.nom.Size = New System.Drawing.Size(136, 24)
        Me.nom.TabIndex = 3
        Me.nom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'point2
        '
        Me.point2.BackColor = System.Drawing.Color.Transparent
        Me.point2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.point2.Location = New System.Drawing.Point(224, 112)
        Me.point2.Name = "point2"
        Me.point2.Size = New System.Drawing.Size(88, 24)
        Me.point2.TabIndex = 5
        Me.point2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'point
        '
        Me.point.BackColor = System.Drawing.Color.Transparent
        Me.point.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.point.Location = New System.Drawing.Point(224, 88)
        Me.point.Name = "point"
        Me.point.Size = New System.Drawing.Size(88, 24)
        Me.point.TabIndex = 6
        Me.point.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nom2
        '
        Me.nom2.BackColor = System.Drawing.Color.Transparent
        Me.nom2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom2.Location = New System.Drawing.Point(80, 112)
        Me.nom2.Name = "nom2"
        Me.nom2.Size = New System.Drawing.Size(136, 24)
        Me.nom2.TabIndex = 4
        Me.nom2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nom3
        '
        Me.nom3.BackColor = System.Drawing.Color.Transparent
        Me.nom3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom3.Location = New System.Drawing.Point(80, 136)
        Me.nom3.Name = "nom3"
        Me.nom3.Size = New System.Drawing.Size(136, 24)
        Me.nom3.TabIndex = 7
        Me.nom3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'nom4
        '
        Me.nom4.AllowDrop = True
        Me.nom4.BackColor = System.Drawing.Color.Transparent
        Me.nom4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nom4.Location = New System.Drawing.Point(80, 160)
        Me.nom4.Name = "nom4"
        Me.nom4.Size = New System.Drawing.Size(136, 24)
        Me.nom4.TabIndex = 8
        Me.nom4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'point3
        '
        Me.point3.BackColor = System.Drawing.Color.Transparent
        Me.point3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.point3.Location = New System.Drawing.Point(224, 136)
        Me.point3.Name = "point3"
        Me.point3.Size = New System.Drawing.Size(88, 24)
        Me.point3.TabIndex = 9
        Me.point3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'point4
        '
        Me.point4.BackColor = System.Drawing.Color.Transparent
        Me.point4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.point4.Location = New System.Drawing.Point(224, 160)
        Me.point4.Name = "point4"
        Me.point4.Size = New System.Drawing.Size(88, 24)
        Me.point4.TabIndex = 10
        Me.point4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(320, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(144, 24)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "temps calculs"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'temps4
        '
        Me.temps4.AllowDrop = True
        Me.temps4.BackColor = System.Drawing.Color.Transparent
        Me.temps4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.temps4.Location = New System.Drawing.Point(320, 160)
        Me.temps4.Name = "temps4"
        Me.temps4.Size = New System.Drawing.Size(88, 24)
        Me.temps4.TabIndex = 18
        Me.temps4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'temps3
        '
        Me.temps3.BackColor = System.Drawing.Color.Transparent
        Me.temps3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.temps3.Location = New System.Drawing.Point(320, 136)
        Me.temps3.Name = "temps3"
        Me.temps3.Size = New System.Drawing.Size(88, 24)
        Me.temps3.TabIndex = 17
        Me.temps3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'temps2
        '
        Me.temps2.BackColor = System.Drawing.Color.Transparent
        Me.temps2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.temps2.Location = New System.Drawing.Point(320, 112)
        Me.temps2.Name = "temps2"
        Me.temps2.Size = New System.Drawing.Size(88, 24)
        Me.temps2.TabIndex = 14
        Me.temps2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'temps1
        '
        Me.temps1.BackColor = System.Drawing.Color.Transparent
        Me.temps1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.temps1.Location = New System.Drawing.Point(320, 88)
        Me.temps1.Name = "temps1"
        Me.temps1.Size = New System.Drawing.Size(88, 24)
        Me.temps1.TabIndex = 13
        Me.temps1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(79, 194)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(349, 20)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Ceci est une version d'évaluation limitée !!!"
        '
        'fin_partie
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(478, 244)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.temps4)
        Me.Controls.Add(Me.temps3)
        Me.Controls.Add(Me.temps2)
        Me.Controls.Add(Me.temps1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.point4)
        Me.Controls.Add(Me.point3)
        Me.Controls.Add(Me.nom4)
        Me.Controls.Add(Me.nom3)
        Me.Controls.Add(Me.point)
        Me.Controls.Add(Me.point2)
        Me.Controls.Add(Me.nom2)
        Me.Controls.Add(Me.nom)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "fin_partie"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
