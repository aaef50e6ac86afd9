<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class REGLAGES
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

    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents division As System.Windows.Forms.CheckBox
    Friend WithEvents multiplication As System.Windows.Forms.CheckBox
    Friend WithEvents soustraction As System.Windows.Forms.CheckBox
    Friend WithEvents addition As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents a2 As System.Windows.Forms.RadioButton
    Friend WithEvents a3 As System.Windows.Forms.RadioButton
    Friend WithEvents seul As System.Windows.Forms.RadioButton
    Friend WithEvents a4 As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents anuler As System.Windows.Forms.Button
    Friend WithEvents nom1 As System.Windows.Forms.TextBox
    Friend WithEvents nom2 As System.Windows.Forms.TextBox
    Friend WithEvents nom3 As System.Windows.Forms.TextBox
    Friend WithEvents nom5 As System.Windows.Forms.TextBox
    Friend WithEvents nom4 As System.Windows.Forms.TextBox
    Friend WithEvents nom8 As System.Windows.Forms.TextBox
    Friend WithEvents nom7 As System.Windows.Forms.TextBox
    Friend WithEvents nom6 As System.Windows.Forms.TextBox
    Friend WithEvents nom9 As System.Windows.Forms.TextBox
    Private WithEvents nom10 As System.Windows.Forms.TextBox
    Friend WithEvents aide As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents niveau1 As System.Windows.Forms.RadioButton
    Friend WithEvents niveau2 As System.Windows.Forms.RadioButton
    Friend WithEvents niveau3 As System.Windows.Forms.RadioButton
    Friend WithEvents niveaux As System.Windows.Forms.GroupBox
    Friend WithEvents multiplicateur As System.Windows.Forms.GroupBox
    Friend WithEvents multiple As System.Windows.Forms.CheckBox
    Friend WithEvents nombre As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(REGLAGES))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.division = New System.Windows.Forms.CheckBox
        Me.multiplication = New System.Windows.Forms.CheckBox
        Me.soustraction = New System.Windows.Forms.CheckBox
        Me.addition = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.niveaux = New System.Windows.Forms.GroupBox
        Me.niveau1 = New System.Windows.Forms.RadioButton
        Me.niveau2 = New System.Windows.Forms.RadioButton
        Me.niveau3 = New System.Windows.Forms.RadioButton
        Me.nom10 = New System.Windows.Forms.TextBox
        Me.nom9 = New System.Windows.Forms.TextBox
        Me.nom6 = New System.Windows.Forms.TextBox
        Me.nom8 = New System.Windows.Forms.TextBox
        Me.nom7 = New System.Windows.Forms.TextBox
        Me.nom5 = New System.Windows.Forms.TextBox
        Me.nom4 = New System.Windows.Forms.TextBox
        Me.nom3 = New System.Windows.Forms.TextBox
        Me.nom2 = New System.Windows.Forms.TextBox
        Me.nom1 = New System.Windows.Forms.TextBox
        Me.a2 = New System.Windows.Forms.RadioButton
        Me.a3 = New System.Windows.Forms.RadioButton
        Me.seul = New System.Windows.Forms.RadioButton
        Me.a4 = New System.Windows.Forms.RadioButton
        Me.Button1 = New System.Windows.Forms.Button
        Me.anuler = New System.Windows.Forms.Button
        Me.aide = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.multiplicateur = New System.Windows.Forms.GroupBox
        Me.nombre = New System.Windows.Forms.TextBox
        Me.multiple = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.niveaux.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.multiplicateur.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.division)
        Me.GroupBox2.Controls.Add(Me.multiplication)
        Me.GroupBox2.Controls.Add(Me.soustraction)
        Me.GroupBox2.Controls.Add(Me.addition)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(16, 176)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(160, 128)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Choix des opérations"
        '
        'division
        '
        Me.division.Checked = True
        Me.division.CheckState = System.Windows.Forms.CheckState.Checked
        Me.division.Location = New System.Drawing.Point(16, 96)
        Me.division.Name = "division"
        Me.division.Size = New System.Drawing.Size(128, 24)
        Me.division.TabIndex = 3
        Me.division.Text = "division"
        '
        'multiplication
        '
        Me.multiplication.Checked = True
        Me.multiplication.CheckState = System.Windows.Forms.CheckState.Checked
        Me.multiplication.Location = New System.Drawing.Point(16, 72)
        Me.multiplication.Name = "multiplication"
        Me.multiplication.Size = New System.Drawing.Size(128, 24)
        Me.multiplication.TabIndex = 2
        Me.multiplication.Text = "multiplication"
        '
        'soustraction
        '
        Me.soustraction.Checked = True
        Me.soustraction.CheckState = System.Windows.Forms.CheckState.Checked
        Me.soustraction.Location = New System.Drawing.Point(16, 48)
        Me.soustraction.Name = "soustraction"
        Me.soustraction.Size = New System.Drawing.Size(128, 24)
        Me.soustraction.TabIndex = 1
        Me.soustraction.Text = "soustraction"
        '
        'addition
        '
        Me.addition.Checked = True
        Me.addition.CheckState = System.Windows.Forms.CheckState.Checked
        Me.addition.Location = New System.Drawing.Point(16, 24)
        Me.addition.Name = "addition"
        Me.addition.Size = New System.Drawing.Size(128, 24)
        Me.addition.TabIndex = 0
        Me.addition.Text = "addition"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.niveaux)
        Me.GroupBox1.Controls.Add(Me.nom10)
        Me.GroupBox1.Controls.Add(Me.nom9)
        Me.GroupBox1.Controls.Add(Me.nom6)
        Me.GroupBox1.Controls.Add(Me.nom8)
        Me.GroupBox1.Controls.Add(Me.nom7)
        Me.GroupBox1.Controls.Add(Me.nom5)
        Me.GroupBox1.Controls.Add(Me.nom4)
        Me.GroupBox1.Controls.Add(Me.nom3)
        Me.GroupBox1.Controls.Add(Me.nom2)
        Me.GroupBox1.Controls.Add(Me.nom1)
        Me.GroupBox1.Controls.Add(Me.a2)
        Me.GroupBox1.Controls.Add(Me.a3)
        Me.GroupBox1.Controls.Add(Me.seul)
        Me.GroupBox1.Controls.Add(Me.a4)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(16, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(672, 128)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Choix du mode "
        '
        'niveaux
        '
        Me.niveaux.Controls.Add(Me.niveau1)
        Me.niveaux.Controls.Add(Me.niveau2)
        Me.niveaux.Controls.Add(Me.niveau3)
        Me.niveaux.Location = New System.Drawing.Point(272, 20)
        Me.niveaux.Name = "niveaux"
        Me.niveaux.Size = New System.Drawing.Size(392, 26)
        Me.niveaux.TabIndex = 14
        Me.niveaux.TabStop = False
        '
        'niveau1
        '
        Me.niveau1.BackColor = System.Drawing.Color.Transparent
        Me.niveau1.Checked = True
        Me.niveau1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.niveau1.Location = New System.Drawing.Point(8, 0)
        Me.niveau1.Name = "niveau1"
        Me.niveau1.Size = New System.Drawing.Size(112, 24)
        Me.niveau1.TabIndex = 14
        Me.niveau1.TabStop = True
        Me.niveau1.Text = "niveau débutant"
        Me.niveau1.UseVisualStyleBackColor = False
        '
        'niveau2
        '
        Me.niveau2.BackColor = System.Drawing.Color.Transparent
        Me.niveau2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.niveau2.Location = New System.Drawing.Point(120, 0)
        Me.niveau2.Name = "niveau2"
        Me.niveau2.Size = New System.Drawing.Size(136, 24)
        Me.niveau2.TabIndex = 15
        Me.niveau2.Text = "niveau moyen"
        Me.niveau2.UseVisualStyleBackColor = False
        '
        'niveau3
        '
        Me.niveau3.BackColor = System.Drawing.Color.Transparent
        Me.niveau3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.niveau3.Location = New System.Drawing.Point(264, 0)
        Me.niveau3.Name = "niveau3"
        Me.niveau3.Size = New System.Drawing.Size(120, 24)
        Me.niveau3.TabIndex = 16
        Me.niveau3.Text = "niveau fort"
        Me.niveau3.UseVisualStyleBackColor = False
        '
        'nom10
        '
        Me.nom10.Location = New System.Drawing.Point(496, 96)
        Me.nom10.MaxLength = 8
        Me.nom10.Name = "nom10"
        Me.nom10.Size = New System.Drawing.Size(96, 20)
        Me.nom10.TabIndex = 13
        '
        'nom9
        '
        Me.nom9.Location = New System.Drawing.Point(384, 96)
        Me.nom9.MaxLength = 8
        Me.nom9.Name = "nom9"
        Me.nom9.Size = New System.Drawing.Size(96, 20)
        Me.nom9.TabIndex = 12
        '
        'nom6
        '
        Me.nom6.Location = New System.Drawing.Point(384, 72)
        Me.nom6.MaxLength = 8
        Me.nom6.Name = "nom6"
        Me.nom6.Size = New System.Drawing.Size(96, 20)
        Me.nom6.TabIndex = 11
        '
        'nom8
        '
        Me.nom8.Location = New System.Drawing.Point(272, 96)
        Me.nom8.MaxLength = 8
        Me.nom8.Name = "nom8"
        Me.nom8.Size = New System.Drawing.Size(96, 20)
        Me.nom8.TabIndex = 10
        '
        'nom7
        '
        Me.nom7.Location = New System.Drawing.Point(160, 96)
        Me.nom7.MaxLength = 8
        Me.nom7.Name = "nom7"
        Me.nom7.Size = New System.Drawing.Size(96, 20)
        Me.nom7.TabIndex = 9
        '
        'nom5
        '
        Me.nom5.Location = New System.Drawing.Point(272, 72)
        Me.nom5.MaxLength = 8
        Me.nom5.Name = "nom5"
        Me.nom5.Size = New System.Drawing.Size(96, 20)
        Me.nom5.TabIndex = 8
        '
        'nom4
        '
        Me.nom4.Location = New System.Drawing.Point(160, 72)
        Me.nom4.MaxLength = 8
        Me.nom4.Name = "nom4"
        Me.nom4.Size = New System.Drawing.Size(96, 20)
        Me.nom4.TabIndex = 7
        '
        'nom3
        '
        Me.nom3.Location = New System.Drawing.Point(272, 48)
        Me.nom3.MaxLength = 8
        Me.nom3.Name = "nom3"
        Me.nom3.Size = New System.Drawing.Size(96, 20)
        Me.nom3.TabIndex = 6
        '
        'nom2
        '
        Me.nom2.Location = New System.Drawing.Point(160, 48)
        Me.nom2.MaxLength = 8
        Me.nom2.Name = "nom2"
        Me.nom2.Size = New System.Drawing.Size(96, 20)
        Me.nom2.TabIndex = 5
        '
        'nom1
        '
        Me.nom1.Location = New System.Drawing.Point(160, 24)
        Me.nom1.MaxLength = 8
        Me.nom1.Name = "nom1"
        Me.nom1.Size = New System.Drawing.Size(96, 20)
        Me.nom1.TabIndex = 4
        '
        'a2
        '
        Me.a2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.a2.Location = New System.Drawing.Point(8, 48)
        Me.a2.Name = "a2"
        Me.a2.Size = New System.Drawing.Size(144, 24)
        Me.a2.TabIndex = 1
        Me.a2.Text = "Jouer à 2   "
        '
        'a3
        '
        Me.a3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.a3.Location = New System.Drawing.Point(8, 72)
        Me.a3.Name = "a3"
        Me.a3.Size = New System.Drawing.Size(144, 24)
        Me.a3.TabIndex = 2
        Me.a3.Text = "Jouer à 3   "
        '
        'seul
        '
        Me.seul.BackColor = System.Drawing.Color.Transparent
        Me.seul.Checked = True
        Me.seul.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.seul.Location = New System.Drawing.Point(8, 24)
        Me.seul.Name = "seul"
        Me.seul.Size = New System.Drawing.Size(152, 24)
        Me.seul.TabIndex = 0
        Me.seul.TabStop = True
        Me.seul.Text = "Jouer contre l'ordinateur"
        Me.seul.UseVisualStyleBackColor = False
        '
        'a4
        '
        Me.a4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.a4.Location = New System.Drawing.Point(8, 96)
        Me.a4.Name = "a4"
        Me.a4.Size = New System.Drawing.Size(144, 24)
        Me.a4.TabIndex = 3
        Me.a4.Text = "Jouer à 4   "
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(576, 236)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 24)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Jouer"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'anuler
        '
        Me.anuler.BackColor = System.Drawing.Color.Transparent
        Me.anuler.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.anuler.Location = New System.Drawing.Point(576, 266)
        Me.anuler.Name = "anuler"
        Me.anuler.Size = New System.Drawing.Size(112, 24)
        Me.anuler.TabIndex = 10
        Me.anuler.Text = "Quitter"
        Me.anuler.UseVisualStyleBackColor = False
        '
        'aide
        '
        Me.aide.BackColor = System.Drawing.Color.Transparent
        Me.aide.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.aide.Location = New System.Drawing.Point(576, 296)
        Me.aide.Name = "aide"
        Me.aide.Size = New System.Drawing.Size(112, 24)
        Me.aide.TabIndex = 11
        Me.aide.Text = "Aide"
        Me.aide.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.PictureBox4)
        Me.GroupBox3.Controls.Add(Me.PictureBox3)
        Me.GroupBox3.Controls.Add(Me.PictureBox2)
        Me.GroupBox3.Controls.Add(Me.PictureBox1)
        Me.GroupBox3.Controls.Add(Me.RadioButton2)
        Me.GroupBox3.Controls.Add(Me.RadioButton3)
        Me.GroupBox3.Controls.Add(Me.RadioButton1)
        Me.GroupBox3.Controls.Add(Me.RadioButton4)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(200, 176)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(192, 128)
        Me.GroupBox3.TabIndex = 12
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Langues"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(120, 88)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(56, 24)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 11
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(32, 88)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(56, 24)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 10
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(120, 40)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(56, 24)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 9
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(32, 40)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(56, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'RadioButton2
        '
        Me.RadioButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton2.Location = New System.Drawing.Point(96, 40)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(144, 24)
        Me.RadioButton2.TabIndex = 5
        '
        'RadioButton3
        '
        Me.RadioButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton3.Location = New System.Drawing.Point(16, 88)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(64, 24)
        Me.RadioButton3.TabIndex = 6
        '
        'RadioButton1
        '
        Me.RadioButton1.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(16, 40)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(152, 24)
        Me.RadioButton1.TabIndex = 4
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'RadioButton4
        '
        Me.RadioButton4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton4.Location = New System.Drawing.Point(96, 88)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(144, 24)
        Me.RadioButton4.TabIndex = 7
        '
        'multiplicateur
        '
        Me.multiplicateur.BackColor = System.Drawing.Color.Transparent
        Me.multiplicateur.Controls.Add(Me.nombre)
        Me.multiplicateur.Controls.Add(Me.multiple)
        Me.multiplicateur.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.multiplicateur.Location = New System.Drawing.Point(416, 176)
        Me.multiplicateur.Name = "multiplicateur"
        Me.multiplicateur.Size = New System.Drawing.Size(136, 64)
        Me.multiplicateur.TabIndex = 13
        Me.multiplicateur.TabStop = False
        Me.multiplicateur.Text = "Multiplicateur"
        '
        'nombre
        '
        Me.nombre.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nombre.Location = New System.Drawing.Point(48, 24)
        Me.nombre.MaxLength = 4
        Me.nombre.Name = "nombre"
        Me.nombre.Size = New System.Drawing.Size(48, 20)
        Me.nombre.TabIndex = 1
        '
        'multiple
        '
        Me.multiple.Location = New System.Drawing.Point(16, 24)
        Me.multiple.Name = "multiple"
        Me.multiple.Size = New System.Drawing.Size(16, 24)
        Me.multiple.TabIndex = 0
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.Transparent
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(576, 326)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(112, 24)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = "Aide Vidéo"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.Transparent
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(576, 176)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(112, 54)
        Me.Button3.TabIndex = 15
        Me.Button3.Text = "Enregistrer la configuration"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'REGLAGES
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(704, 350)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.multiplicateur)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.aide)
        Me.Controls.Add(Me.anuler)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "REGLAGES"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ALVATRA"
        Me.TopMost = True
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.niveaux.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.multiplicateur.ResumeLayout(False)
        Me.multiplicateur.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
