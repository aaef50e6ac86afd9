Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart7()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(seul))
        Me.triangle8_1.OcxState = CType(resources.GetObject("triangle8_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle8_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle8_1.TabIndex = 48
        Me.triangle8_1.Visible = False
        Me.triangle7_6.AllowDrop = True
        Me.triangle7_6.ContainingControl = Me
        Me.triangle7_6.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_6.Name = "triangle7_6"
        Me.triangle7_6.OcxState = CType(resources.GetObject("triangle7_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle7_6.TabIndex = 47
        Me.triangle7_6.Visible = False
        Me.triangle7_5.AllowDrop = True
        Me.triangle7_5.ContainingControl = Me
        Me.triangle7_5.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_5.Name = "triangle7_5"
        Me.triangle7_5.OcxState = CType(resources.GetObject("triangle7_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_5.Size = New System.Drawing.Size(60, 53)
        Me.triangle7_5.TabIndex = 46
        Me.triangle7_5.Visible = False
        Me.triangle7_4.AllowDrop = True
        Me.triangle7_4.ContainingControl = Me
        Me.triangle7_4.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_4.Name = "triangle7_4"
        Me.triangle7_4.OcxState = CType(resources.GetObject("triangle7_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle7_4.TabIndex = 45
        Me.triangle7_4.Visible = False
        Me.triangle7_3.AllowDrop = True
        Me.triangle7_3.ContainingControl = Me
        Me.triangle7_3.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_3.Name = "triangle7_3"
        Me.triangle7_3.OcxState = CType(resources.GetObject("triangle7_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle7_3.TabIndex = 44
        Me.triangle7_3.Visible = False
        Me.triangle7_2.AllowDrop = True
        Me.triangle7_2.ContainingControl = Me
        Me.triangle7_2.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_2.Name = "triangle7_2"
        Me.triangle7_2.OcxState = CType(resources.GetObject("triangle7_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle7_2.TabIndex = 43
        Me.triangle7_2.Visible = False
        Me.triangle7_1.AllowDrop = True
        Me.triangle7_1.ContainingControl = Me
        Me.triangle7_1.Location = New System.Drawing.Point(416, 16)
        Me.triangle7_1.Name = "triangle7_1"
        Me.triangle7_1.OcxState = CType(resources.GetObject("triangle7_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle7_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle7_1.TabIndex = 42
        Me.triangle7_1.Visible = False
        Me.triangle6_6.AllowDrop = True
        Me.triangle6_6.ContainingControl = Me
        Me.triangle6_6.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_6.Name = "triangle6_6"
        Me.triangle6_6.OcxState = CType(resources.GetObject("triangle6_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_6.Size = New System.Drawing.Size(60, 52)
        Me.triangle6_6.TabIndex = 41
        Me.triangle6_6.Visible = False
        Me.triangle6_5.AllowDrop = True
        Me.triangle6_5.ContainingControl = Me
        Me.triangle6_5.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_5.Name = "triangle6_5"
        Me.triangle6_5.OcxState = CType(resources.GetObject("triangle6_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_5.Size = New System.Drawing.Size(60, 53)
        Me.triangle6_5.TabIndex = 40
        Me.triangle6_5.Visible = False
        Me.triangle6_4.AllowDrop = True
        Me.triangle6_4.ContainingControl = Me
        Me.triangle6_4.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_4.Name = "triangle6_4"
        Me.triangle6_4.OcxState = CType(resources.GetObject("triangle6_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_4.Size = New System.Drawing.Size(60, 53)
        Me.triangle6_4.TabIndex = 39
        Me.triangle6_4.Visible = False
        Me.triangle6_3.AllowDrop = True
        Me.triangle6_3.ContainingControl = Me
        Me.triangle6_3.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_3.Name = "triangle6_3"
        Me.triangle6_3.OcxState = CType(resources.GetObject("triangle6_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle6_3.TabIndex = 38
        Me.triangle6_3.Visible = False
        Me.triangle6_2.AllowDrop = True
        Me.triangle6_2.ContainingControl = Me
        Me.triangle6_2.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_2.Name = "triangle6_2"
        Me.triangle6_2.OcxState = CType(resources.GetObject("triangle6_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle6_2.TabIndex = 37
        Me.triangle6_2.Visible = False
        Me.triangle6_1.AllowDrop = True
        Me.triangle6_1.ContainingControl = Me
        Me.triangle6_1.Location = New System.Drawing.Point(352, 16)
        Me.triangle6_1.Name = "triangle6_1"
        Me.triangle6_1.OcxState = CType(resources.GetObject("triangle6_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle6_1.Size = New System.Drawing.Size(60, 53)
        Me.triangle6_1.TabIndex = 36
        Me.triangle6_1.Visible = False
        Me.triangle5_6.AllowDrop = True
        Me.triangle5_6.ContainingControl = Me
        Me.triangle5_6.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_6.Name = "triangle5_6"
        Me.triangle5_6.OcxState = CType(resources.GetObject("triangle5_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle5_6.TabIndex = 35
        Me.triangle5_6.Visible = False
        Me.triangle5_5.AllowDrop = True
        Me.triangle5_5.ContainingControl = Me
        Me.triangle5_5.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_5.Name = "triangle5_5"
        Me.triangle5_5.OcxState = CType(resources.GetObject("triangle5_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_5.Size = New System.Drawing.Size(60, 53)
        Me.triangle5_5.TabIndex = 34
        Me.triangle5_5.Visible = False
        Me.triangle5_4.AllowDrop = True
        Me.triangle5_4.ContainingControl = Me
        Me.triangle5_4.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_4.Name = "triangle5_4"
        Me.triangle5_4.OcxState = CType(resources.GetObject("triangle5_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle5_4.TabIndex = 33
        Me.triangle5_4.Visible = False
        Me.triangle5_3.AllowDrop = True
        Me.triangle5_3.ContainingControl = Me
        Me.triangle5_3.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_3.Name = "triangle5_3"
        Me.triangle5_3.OcxState = CType(resources.GetObject("triangle5_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle5_3.TabIndex = 32
        Me.triangle5_3.Visible = False
        Me.triangle5_2.AllowDrop = True
        Me.triangle5_2.ContainingControl = Me
        Me.triangle5_2.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_2.Name = "triangle5_2"
        Me.triangle5_2.OcxState = CType(resources.GetObject("triangle5_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle5_2.TabIndex = 31
        Me.triangle5_2.Visible = False
        Me.triangle5_1.AllowDrop = True
        Me.triangle5_1.ContainingControl = Me
        Me.triangle5_1.Location = New System.Drawing.Point(288, 16)
        Me.triangle5_1.Name = "triangle5_1"
        Me.triangle5_1.OcxState = CType(resources.GetObject("triangle5_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle5_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle5_1.TabIndex = 30
        Me.triangle5_1.Visible = False
        Me.triangle4_6.AllowDrop = True
        Me.triangle4_6.ContainingControl = Me
        Me.triangle4_6.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_6.Name = "triangle4_6"
        Me.triangle4_6.OcxState = CType(resources.GetObject("triangle4_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle4_6.TabIndex = 29
        Me.triangle4_6.Visible = False
        Me.triangle4_5.AllowDrop = True
        Me.triangle4_5.ContainingControl = Me
        Me.triangle4_5.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_5.Name = "triangle4_5"
        Me.triangle4_5.OcxState = CType(resources.GetObject("triangle4_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle4_5.TabIndex = 28
        Me.triangle4_5.Visible = False
        Me.triangle4_4.AllowDrop = True
        Me.triangle4_4.ContainingControl = Me
        Me.triangle4_4.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_4.Name = "triangle4_4"
        Me.triangle4_4.OcxState = CType(resources.GetObject("triangle4_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle4_4.TabIndex = 27
        Me.triangle4_4.Visible = False
        Me.triangle4_3.AllowDrop = True
        Me.triangle4_3.ContainingControl = Me
        Me.triangle4_3.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_3.Name = "triangle4_3"
        Me.triangle4_3.OcxState = CType(resources.GetObject("triangle4_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle4_3.TabIndex = 26
        Me.triangle4_3.Visible = False
        Me.triangle4_2.AllowDrop = True
        Me.triangle4_2.ContainingControl = Me
        Me.triangle4_2.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_2.Name = "triangle4_2"
        Me.triangle4_2.OcxState = CType(resources.GetObject("triangle4_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle4_2.TabIndex = 25
        Me.triangle4_2.Visible = False
        Me.triangle4_1.AllowDrop = True
        Me.triangle4_1.ContainingControl = Me
        Me.triangle4_1.Location = New System.Drawing.Point(224, 16)
        Me.triangle4_1.Name = "triangle4_1"
        Me.triangle4_1.OcxState = CType(resources.GetObject("triangle4_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle4_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle4_1.TabIndex = 24
        Me.triangle4_1.Visible = False
        Me.triangle3_6.AllowDrop = True
        Me.triangle3_6.ContainingControl = Me
        Me.triangle3_6.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_6.Name = "triangle3_6"
        Me.triangle3_6.OcxState = CType(resources.GetObject("triangle3_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle3_6.TabIndex = 23
        Me.triangle3_6.Visible = False
        Me.triangle3_5.AllowDrop = True
        Me.triangle3_5.ContainingControl = Me
        Me.triangle3_5.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_5.Name = "triangle3_5"
        Me.triangle3_5.OcxState = CType(resources.GetObject("triangle3_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle3_5.TabIndex = 22
        Me.triangle3_5.Visible = False
        Me.triangle3_4.AllowDrop = True
        Me.triangle3_4.ContainingControl = Me
        Me.triangle3_4.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_4.Name = "triangle3_4"
        Me.triangle3_4.OcxState = CType(resources.GetObject("triangle3_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle3_4.TabIndex = 21
        Me.triangle3_4.Visible = False
        Me.triangle3_3.AllowDrop = True
        Me.triangle3_3.ContainingControl = Me
        Me.triangle3_3.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_3.Name = "triangle3_3"
        Me.triangle3_3.OcxState = CType(resources.GetObject("triangle3_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle3_3.TabIndex = 20
        Me.triangle3_3.Visible = False
        Me.triangle3_2.AllowDrop = True
        Me.triangle3_2.ContainingControl = Me
        Me.triangle3_2.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_2.Name = "triangle3_2"
        Me.triangle3_2.OcxState = CType(resources.GetObject("triangle3_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle3_2.TabIndex = 19
        Me.triangle3_2.Visible = False
        Me.triangle3_1.AllowDrop = True
        Me.triangle3_1.ContainingControl = Me
        Me.triangle3_1.Location = New System.Drawing.Point(160, 16)
        Me.triangle3_1.Name = "triangle3_1"
        Me.triangle3_1.OcxState = CType(resources.GetObject("triangle3_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle3_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle3_1.TabIndex = 18
        Me.triangle3_1.Visible = False
        Me.triangle2_6.AllowDrop = True
        Me.triangle2_6.ContainingControl = Me
        Me.triangle2_6.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_6.Name = "triangle2_6"
        Me.triangle2_6.OcxState = CType(resources.GetObject("triangle2_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle2_6.TabIndex = 17
        Me.triangle2_6.Visible = False
        Me.triangle2_5.AllowDrop = True
        Me.triangle2_5.ContainingControl = Me
        Me.triangle2_5.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_5.Name = "triangle2_5"
        Me.triangle2_5.OcxState = CType(resources.GetObject("triangle2_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_5.TabIndex = 16
        Me.triangle2_5.Visible = False
        Me.triangle2_4.AllowDrop = True
        Me.triangle2_4.ContainingControl = Me
        Me.triangle2_4.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_4.Name = "triangle2_4"
        Me.triangle2_4.OcxState = CType(resources.GetObject("triangle2_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_4.TabIndex = 15
        Me.triangle2_4.Visible = False
        Me.triangle2_3.AllowDrop = True
        Me.triangle2_3.ContainingControl = Me
        Me.triangle2_3.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_3.Name = "triangle2_3"
        Me.triangle2_3.OcxState = CType(resources.GetObject("triangle2_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_3.TabIndex = 14
        Me.triangle2_3.Visible = False
        Me.triangle2_2.AllowDrop = True
        Me.triangle2_2.ContainingControl = Me
        Me.triangle2_2.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_2.Name = "triangle2_2"
        Me.triangle2_2.OcxState = CType(resources.GetObject("triangle2_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle2_2.TabIndex = 13
        Me.triangle2_2.Visible = False
        Me.triangle2_1.AllowDrop = True
        Me.triangle2_1.ContainingControl = Me
        Me.triangle2_1.Location = New System.Drawing.Point(88, 16)
        Me.triangle2_1.Name = "triangle2_1"
        Me.triangle2_1.OcxState = CType(resources.GetObject("triangle2_1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle2_1.Size = New System.Drawing.Size(60, 52)
        Me.triangle2_1.TabIndex = 12
        Me.triangle2_1.Visible = False
        Me.triangle1_2.AllowDrop = True
        Me.triangle1_2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.triangle1_2.ContainingControl = Me
        Me.triangle1_2.Location = New System.Drawing.Point(10, 14)
        Me.triangle1_2.Name = "triangle1_2"
        Me.triangle1_2.OcxState = CType(resources.GetObject("triangle1_2.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_2.Size = New System.Drawing.Size(60, 53)
        Me.triangle1_2.TabIndex = 4
        Me.triangle1_2.Visible = False
        Me.triangle1_6.AllowDrop = True
        Me.triangle1_6.ContainingControl = Me
        Me.triangle1_6.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_6.Name = "triangle1_6"
        Me.triangle1_6.OcxState = CType(resources.GetObject("triangle1_6.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_6.Size = New System.Drawing.Size(60, 53)
        Me.triangle1_6.TabIndex = 8
        Me.triangle1_6.Visible = False
        Me.triangle1_5.AllowDrop = True
        Me.triangle1_5.ContainingControl = Me
        Me.triangle1_5.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_5.Name = "triangle1_5"
        Me.triangle1_5.OcxState = CType(resources.GetObject("triangle1_5.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_5.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_5.TabIndex = 7
        Me.triangle1_5.Visible = False
        Me.triangle1_4.AllowDrop = True
        Me.triangle1_4.ContainingControl = Me
        Me.triangle1_4.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_4.Name = "triangle1_4"
        Me.triangle1_4.OcxState = CType(resources.GetObject("triangle1_4.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_4.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_4.TabIndex = 6
        Me.triangle1_4.Visible = False
        Me.triangle1_3.AllowDrop = True
        Me.triangle1_3.ContainingControl = Me
        Me.triangle1_3.Location = New System.Drawing.Point(24, 16)
        Me.triangle1_3.Name = "triangle1_3"
        Me.triangle1_3.OcxState = CType(resources.GetObject("triangle1_3.OcxState"), System.Windows.Forms.AxHost.State)
        Me.triangle1_3.Size = New System.Drawing.Size(60, 52)
        Me.triangle1_3.TabIndex = 5
        Me.triangle1_3.Visible = False
        Me.socle1.AllowDrop = True
        Me.socle1.BackColor = System.Drawing.Color.Transparent
        Me.socle1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.socle1.Location = New System.Drawing.Point(256, 392)
        Me.socle1.Name = "socle1"
        Me.socle1.Size = New System.Drawing.Size(144, 56)
        Me.socle1.TabIndex = 376
        Me.socle1.Visible = False
        Me.Timer2.Interval = 1000
        '
        'seul
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Cornsilk
        Me.ClientSize = New System.Drawing.Size(664, 462)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1})
        Me.Name = "seul"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ALVATRA"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.triangle1_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.triangle56_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle10_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle61_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle60_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle59_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle58_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle57_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle56_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle55_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle54_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle53_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle52_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle51_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle50_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle49_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle48_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle47_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle46_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle45_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle44_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle43_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle42_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle41_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle40_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle39_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle38_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle37_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle36_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle35_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.triangle34_6, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

End Class
