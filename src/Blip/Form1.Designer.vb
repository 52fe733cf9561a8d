Namespace Blip
	Partial Class Form1
		Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		Friend WithEvents btn1A As System.Windows.Forms.Button
		Friend WithEvents btn1B As System.Windows.Forms.Button
		Friend WithEvents btn1C As System.Windows.Forms.Button
		Friend WithEvents btn1D As System.Windows.Forms.Button
		Friend WithEvents btn1E As System.Windows.Forms.Button
		Friend WithEvents btn1F As System.Windows.Forms.Button
		Friend WithEvents btn1G As System.Windows.Forms.Button
		Friend WithEvents btn1H As System.Windows.Forms.Button
		Friend WithEvents btn1I As System.Windows.Forms.Button
		Friend WithEvents btn2I As System.Windows.Forms.Button
		Friend WithEvents btn2G As System.Windows.Forms.Button
		Friend WithEvents btn2F As System.Windows.Forms.Button
		Friend WithEvents btn2E As System.Windows.Forms.Button
		Friend WithEvents btn2D As System.Windows.Forms.Button
		Friend WithEvents btn7B As System.Windows.Forms.Button
		Friend WithEvents btn2B As System.Windows.Forms.Button
		Friend WithEvents btn2A As System.Windows.Forms.Button
		Friend WithEvents btn3F As System.Windows.Forms.Button
		Friend WithEvents btn3E As System.Windows.Forms.Button
		Friend WithEvents btn3D As System.Windows.Forms.Button
		Friend WithEvents btn3C As System.Windows.Forms.Button
		Friend WithEvents btn3B As System.Windows.Forms.Button
		Friend WithEvents btn3A As System.Windows.Forms.Button
		Friend WithEvents btn4A As System.Windows.Forms.Button
		Friend WithEvents btn5A As System.Windows.Forms.Button
		Friend WithEvents btn7C As System.Windows.Forms.Button
		Friend WithEvents btn6A As System.Windows.Forms.Button
		Friend WithEvents btn7A As System.Windows.Forms.Button
		Friend WithEvents btn8A As System.Windows.Forms.Button
		Friend WithEvents btn9A As System.Windows.Forms.Button
		Friend WithEvents btn3I As System.Windows.Forms.Button
		Friend WithEvents btn3H As System.Windows.Forms.Button
		Friend WithEvents btn3G As System.Windows.Forms.Button
		Friend WithEvents btn2H As System.Windows.Forms.Button
		Friend WithEvents btn4I As System.Windows.Forms.Button
		Friend WithEvents btn4H As System.Windows.Forms.Button
		Friend WithEvents btn4G As System.Windows.Forms.Button
		Friend WithEvents btn4F As System.Windows.Forms.Button
		Friend WithEvents btn7D As System.Windows.Forms.Button
		Friend WithEvents btn4E As System.Windows.Forms.Button
		Friend WithEvents btn4D As System.Windows.Forms.Button
		Friend WithEvents btn4C As System.Windows.Forms.Button
		Friend WithEvents btn4B As System.Windows.Forms.Button
		Friend WithEvents BoardBox As System.Windows.Forms.GroupBox
		Friend WithEvents btn5I As System.Windows.Forms.Button
		Friend WithEvents btn5H As System.Windows.Forms.Button
		Friend WithEvents btn5G As System.Windows.Forms.Button
		Friend WithEvents btn5F As System.Windows.Forms.Button
		Friend WithEvents btn5E As System.Windows.Forms.Button
		Friend WithEvents btn5D As System.Windows.Forms.Button
		Friend WithEvents btn5C As System.Windows.Forms.Button
		Friend WithEvents btn5B As System.Windows.Forms.Button
		Friend WithEvents btn7E As System.Windows.Forms.Button
		Friend WithEvents btn2C As System.Windows.Forms.Button
		Friend WithEvents btn6I As System.Windows.Forms.Button
		Friend WithEvents btn6H As System.Windows.Forms.Button
		Friend WithEvents btn6G As System.Windows.Forms.Button
		Friend WithEvents btn6F As System.Windows.Forms.Button
		Friend WithEvents btn6E As System.Windows.Forms.Button
		Friend WithEvents btn6D As System.Windows.Forms.Button
		Friend WithEvents btn6C As System.Windows.Forms.Button
		Friend WithEvents btn6B As System.Windows.Forms.Button
		Friend WithEvents btn7I As System.Windows.Forms.Button
		Friend WithEvents btn7H As System.Windows.Forms.Button
		Friend WithEvents btn7G As System.Windows.Forms.Button
		Friend WithEvents btn7F As System.Windows.Forms.Button
		Friend WithEvents btn8I As System.Windows.Forms.Button
		Friend WithEvents btn8H As System.Windows.Forms.Button
		Friend WithEvents btn8G As System.Windows.Forms.Button
		Friend WithEvents btn8F As System.Windows.Forms.Button
		Friend WithEvents btn8E As System.Windows.Forms.Button
		Friend WithEvents btn8D As System.Windows.Forms.Button
		Friend WithEvents btn8C As System.Windows.Forms.Button
		Friend WithEvents btn8B As System.Windows.Forms.Button
		Friend WithEvents btn9I As System.Windows.Forms.Button
		Friend WithEvents btn9H As System.Windows.Forms.Button
		Friend WithEvents btn9G As System.Windows.Forms.Button
		Friend WithEvents btn9F As System.Windows.Forms.Button
		Friend WithEvents btn9E As System.Windows.Forms.Button
		Friend WithEvents btn9D As System.Windows.Forms.Button
		Friend WithEvents btn9C As System.Windows.Forms.Button
		Friend WithEvents btn9B As System.Windows.Forms.Button
		Friend WithEvents lstGameText As System.Windows.Forms.ListBox
		Friend WithEvents btnModerate As System.Windows.Forms.Button
		Friend WithEvents btnHard As System.Windows.Forms.Button
		Friend WithEvents btnEasy As System.Windows.Forms.Button
		Friend WithEvents btnVeryHard As System.Windows.Forms.Button

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.btn1A = New System.Windows.Forms.Button()
			Me.btn1B = New System.Windows.Forms.Button()
			Me.btn1C = New System.Windows.Forms.Button()
			Me.btn1D = New System.Windows.Forms.Button()
			Me.btn1E = New System.Windows.Forms.Button()
			Me.btn1F = New System.Windows.Forms.Button()
			Me.btn1G = New System.Windows.Forms.Button()
			Me.btn1H = New System.Windows.Forms.Button()
			Me.btn1I = New System.Windows.Forms.Button()
			Me.btn2I = New System.Windows.Forms.Button()
			Me.btn2H = New System.Windows.Forms.Button()
			Me.btn2G = New System.Windows.Forms.Button()
			Me.btn2F = New System.Windows.Forms.Button()
			Me.btn2E = New System.Windows.Forms.Button()
			Me.btn2D = New System.Windows.Forms.Button()
			Me.btn2C = New System.Windows.Forms.Button()
			Me.btn2B = New System.Windows.Forms.Button()
			Me.btn2A = New System.Windows.Forms.Button()
			Me.btn3I = New System.Windows.Forms.Button()
			Me.btn3H = New System.Windows.Forms.Button()
			Me.btn3G = New System.Windows.Forms.Button()
			Me.btn3F = New System.Windows.Forms.Button()
			Me.btn3E = New System.Windows.Forms.Button()
			Me.btn3D = New System.Windows.Forms.Button()
			Me.btn3C = New System.Windows.Forms.Button()
			Me.btn3B = New System.Windows.Forms.Button()
			Me.btn3A = New System.Windows.Forms.Button()
			Me.btn4I = New System.Windows.Forms.Button()
			Me.btn4H = New System.Windows.Forms.Button()
			Me.btn4G = New System.Windows.Forms.Button()
			Me.btn4F = New System.Windows.Forms.Button()
			Me.btn4E = New System.Windows.Forms.Button()
			Me.btn4D = New System.Windows.Forms.Button()
			Me.btn4C = New System.Windows.Forms.Button()
			Me.btn4B = New System.Windows.Forms.Button()
			Me.btn4A = New System.Windows.Forms.Button()
			Me.btn5I = New System.Windows.Forms.Button()
			Me.btn5H = New System.Windows.Forms.Button()
			Me.btn5G = New System.Windows.Forms.Button()
			Me.btn5F = New System.Windows.Forms.Button()
			Me.btn5E = New System.Windows.Forms.Button()
			Me.btn5D = New System.Windows.Forms.Button()
			Me.btn5C = New System.Windows.Forms.Button()
			Me.btn5B = New System.Windows.Forms.Button()
			Me.btn5A = New System.Windows.Forms.Button()
			Me.btn6I = New System.Windows.Forms.Button()
			Me.btn6H = New System.Windows.Forms.Button()
			Me.btn6G = New System.Windows.Forms.Button()
			Me.btn6F = New System.Windows.Forms.Button()
			Me.btn6E = New System.Windows.Forms.Button()
			Me.btn6D = New System.Windows.Forms.Button()
			Me.btn6C = New System.Windows.Forms.Button()
			Me.btn6B = New System.Windows.Forms.Button()
			Me.btn6A = New System.Windows.Forms.Button()
			Me.btn7I = New System.Windows.Forms.Button()
			Me.btn7H = New System.Windows.Forms.Button()
			Me.btn7G = New System.Windows.Forms.Button()
			Me.btn7F = New System.Windows.Forms.Button()
			Me.btn7E = New System.Windows.Forms.Button()
			Me.btn7D = New System.Windows.Forms.Button()
			Me.btn7C = New System.Windows.Forms.Button()
			Me.btn7B = New System.Windows.Forms.Button()
			Me.btn7A = New System.Windows.Forms.Button()
			Me.btn8I = New System.Windows.Forms.Button()
			Me.btn8H = New System.Windows.Forms.Button()
			Me.btn8G = New System.Windows.Forms.Button()
			Me.btn8F = New System.Windows.Forms.Button()
			Me.btn8E = New System.Windows.Forms.Button()
			Me.btn8D = New System.Windows.Forms.Button()
			Me.btn8C = New System.Windows.Forms.Button()
			Me.btn8B = New System.Windows.Forms.Button()
			Me.btn8A = New System.Windows.Forms.Button()
			Me.btn9I = New System.Windows.Forms.Button()
			Me.btn9H = New System.Windows.Forms.Button()
			Me.btn9G = New System.Windows.Forms.Button()
			Me.btn9F = New System.Windows.Forms.Button()
			Me.btn9E = New System.Windows.Forms.Button()
			Me.btn9D = New System.Windows.Forms.Button()
			Me.btn9C = New System.Windows.Forms.Button()
			Me.btn9B = New System.Windows.Forms.Button()
			Me.btn9A = New System.Windows.Forms.Button()
			Me.BoardBox = New System.Windows.Forms.GroupBox()
			Me.lstGameText = New System.Windows.Forms.ListBox()
			Me.btnModerate = New System.Windows.Forms.Button()
			Me.btnHard = New System.Windows.Forms.Button()
			Me.btnEasy = New System.Windows.Forms.Button()
			Me.btnVeryHard = New System.Windows.Forms.Button()
			Me.BoardBox.SuspendLayout()
			Me.SuspendLayout()
			'
			'btn1A
			'
			Me.btn1A.Location = New System.Drawing.Point(24, 24)
			Me.btn1A.Name = "btn1A"
			Me.btn1A.Size = New System.Drawing.Size(32, 32)
			Me.btn1A.TabIndex = 0
			Me.btn1A.Text = "1"
			'
			'btn1B
			'
			Me.btn1B.Location = New System.Drawing.Point(56, 24)
			Me.btn1B.Name = "btn1B"
			Me.btn1B.Size = New System.Drawing.Size(32, 32)
			Me.btn1B.TabIndex = 1
			Me.btn1B.Text = "2"
			'
			'btn1C
			'
			Me.btn1C.Location = New System.Drawing.Point(88, 24)
			Me.btn1C.Name = "btn1C"
			Me.btn1C.Size = New System.Drawing.Size(32, 32)
			Me.btn1C.TabIndex = 2
			Me.btn1C.Text = "3"
			'
			'btn1D
			'
			Me.btn1D.Location = New System.Drawing.Point(120, 24)
			Me.btn1D.Name = "btn1D"
			Me.btn1D.Size = New System.Drawing.Size(32, 32)
			Me.btn1D.TabIndex = 3
			Me.btn1D.Text = "4"
			'
			'btn1E
			'
			Me.btn1E.Location = New System.Drawing.Point(152, 24)
			Me.btn1E.Name = "btn1E"
			Me.btn1E.Size = New System.Drawing.Size(32, 32)
			Me.btn1E.TabIndex = 4
			Me.btn1E.Text = "5"
			'
			'btn1F
			'
			Me.btn1F.Location = New System.Drawing.Point(184, 24)
			Me.btn1F.Name = "btn1F"
			Me.btn1F.Size = New System.Drawing.Size(32, 32)
			Me.btn1F.TabIndex = 5
			Me.btn1F.Text = "6"
			'
			'btn1G
			'
			Me.btn1G.Location = New System.Drawing.Point(216, 24)
			Me.btn1G.Name = "btn1G"
			Me.btn1G.Size = New System.Drawing.Size(32, 32)
			Me.btn1G.TabIndex = 6
			Me.btn1G.Text = "7"
			'
			'btn1H
			'
			Me.btn1H.Location = New System.Drawing.Point(248, 24)
			Me.btn1H.Name = "btn1H"
			Me.btn1H.Size = New System.Drawing.Size(32, 32)
			Me.btn1H.TabIndex = 7
			Me.btn1H.Text = "8"
			'
			'btn1I
			'
			Me.btn1I.Location = New System.Drawing.Point(280, 24)
			Me.btn1I.Name = "btn1I"
			Me.btn1I.Size = New System.Drawing.Size(32, 32)
			Me.btn1I.TabIndex = 8
			Me.btn1I.Text = "9"
			'
			'btn2I
			'
			Me.btn2I.Location = New System.Drawing.Point(280, 56)
			Me.btn2I.Name = "btn2I"
			Me.btn2I.Size = New System.Drawing.Size(32, 32)
			Me.btn2I.TabIndex = 17
			Me.btn2I.Text = "9"
			'
			'btn2H
			'
			Me.btn2H.Location = New System.Drawing.Point(248, 56)
			Me.btn2H.Name = "btn2H"
			Me.btn2H.Size = New System.Drawing.Size(32, 32)
			Me.btn2H.TabIndex = 16
			Me.btn2H.Text = "8"
			'
			'btn2G
			'
			Me.btn2G.Location = New System.Drawing.Point(216, 56)
			Me.btn2G.Name = "btn2G"
			Me.btn2G.Size = New System.Drawing.Size(32, 32)
			Me.btn2G.TabIndex = 15
			Me.btn2G.Text = "7"
			'
			'btn2F
			'
			Me.btn2F.Location = New System.Drawing.Point(184, 56)
			Me.btn2F.Name = "btn2F"
			Me.btn2F.Size = New System.Drawing.Size(32, 32)
			Me.btn2F.TabIndex = 14
			Me.btn2F.Text = "6"
			'
			'btn2E
			'
			Me.btn2E.Location = New System.Drawing.Point(152, 56)
			Me.btn2E.Name = "btn2E"
			Me.btn2E.Size = New System.Drawing.Size(32, 32)
			Me.btn2E.TabIndex = 13
			Me.btn2E.Text = "5"
			'
			'btn2D
			'
			Me.btn2D.Location = New System.Drawing.Point(120, 56)
			Me.btn2D.Name = "btn2D"
			Me.btn2D.Size = New System.Drawing.Size(32, 32)
			Me.btn2D.TabIndex = 12
			Me.btn2D.Text = "4"
			'
			'btn2C
			'
			Me.btn2C.Location = New System.Drawing.Point(88, 56)
			Me.btn2C.Name = "btn2C"
			Me.btn2C.Size = New System.Drawing.Size(32, 32)
			Me.btn2C.TabIndex = 11
			Me.btn2C.Text = "3"
			'
			'btn2B
			'
			Me.btn2B.Location = New System.Drawing.Point(56, 56)
			Me.btn2B.Name = "btn2B"
			Me.btn2B.Size = New System.Drawing.Size(32, 32)
			Me.btn2B.TabIndex = 10
			Me.btn2B.Text = "2"
			'
			'btn2A
			'
			Me.btn2A.Location = New System.Drawing.Point(24, 56)
			Me.btn2A.Name = "btn2A"
			Me.btn2A.Size = New System.Drawing.Size(32, 32)
			Me.btn2A.TabIndex = 9
			Me.btn2A.Text = "1"
			'
			'btn3I
			'
			Me.btn3I.Location = New System.Drawing.Point(280, 88)
			Me.btn3I.Name = "btn3I"
			Me.btn3I.Size = New System.Drawing.Size(32, 32)
			Me.btn3I.TabIndex = 26
			Me.btn3I.Text = "9"
			'
			'btn3H
			'
			Me.btn3H.Location = New System.Drawing.Point(248, 88)
			Me.btn3H.Name = "btn3H"
			Me.btn3H.Size = New System.Drawing.Size(32, 32)
			Me.btn3H.TabIndex = 25
			Me.btn3H.Text = "8"
			'
			'btn3G
			'
			Me.btn3G.Location = New System.Drawing.Point(216, 88)
			Me.btn3G.Name = "btn3G"
			Me.btn3G.Size = New System.Drawing.Size(32, 32)
			Me.btn3G.TabIndex = 24
			Me.btn3G.Text = "7"
			'
			'btn3F
			'
			Me.btn3F.Location = New System.Drawing.Point(184, 88)
			Me.btn3F.Name = "btn3F"
			Me.btn3F.Size = New System.Drawing.Size(32, 32)
			Me.btn3F.TabIndex = 23
			Me.btn3F.Text = "6"
			'
			'btn3E
			'
			Me.btn3E.Location = New System.Drawing.Point(152, 88)
			Me.btn3E.Name = "btn3E"
			Me.btn3E.Size = New System.Drawing.Size(32, 32)
			Me.btn3E.TabIndex = 22
			Me.btn3E.Text = "5"
			'
			'btn3D
			'
			Me.btn3D.Location = New System.Drawing.Point(120, 88)
			Me.btn3D.Name = "btn3D"
			Me.btn3D.Size = New System.Drawing.Size(32, 32)
			Me.btn3D.TabIndex = 21
			Me.btn3D.Text = "4"
			'
			'btn3C
			'
			Me.btn3C.Location = New System.Drawing.Point(88, 88)
			Me.btn3C.Name = "btn3C"
			Me.btn3C.Size = New System.Drawing.Size(32, 32)
			Me.btn3C.TabIndex = 20
			Me.btn3C.Text = "3"
			'
			'btn3B
			'
			Me.btn3B.Location = New System.Drawing.Point(56, 88)
			Me.btn3B.Name = "btn3B"
			Me.btn3B.Size = New System.Drawing.Size(32, 32)
			Me.btn3B.TabIndex = 19
			Me.btn3B.Text = "2"
			'
			'btn3A
			'
			Me.btn3A.Location = New System.Drawing.Point(24, 88)
			Me.btn3A.Name = "btn3A"
			Me.btn3A.Size = New System.Drawing.Size(32, 32)
			Me.btn3A.TabIndex = 18
			Me.btn3A.Text = "1"
			'
			'btn4I
			'
			Me.btn4I.Location = New System.Drawing.Point(280, 120)
			Me.btn4I.Name = "btn4I"
			Me.btn4I.Size = New System.Drawing.Size(32, 32)
			Me.btn4I.TabIndex = 35
			Me.btn4I.Text = "9"
			'
			'btn4H
			'
			Me.btn4H.Location = New System.Drawing.Point(248, 120)
			Me.btn4H.Name = "btn4H"
			Me.btn4H.Size = New System.Drawing.Size(32, 32)
			Me.btn4H.TabIndex = 34
			Me.btn4H.Text = "8"
			'
			'btn4G
			'
			Me.btn4G.Location = New System.Drawing.Point(216, 120)
			Me.btn4G.Name = "btn4G"
			Me.btn4G.Size = New System.Drawing.Size(32, 32)
			Me.btn4G.TabIndex = 33
			Me.btn4G.Text = "7"
			'
			'btn4F
			'
			Me.btn4F.Location = New System.Drawing.Point(184, 120)
			Me.btn4F.Name = "btn4F"
			Me.btn4F.Size = New System.Drawing.Size(32, 32)
			Me.btn4F.TabIndex = 32
			Me.btn4F.Text = "6"
			'
			'btn4E
			'
			Me.btn4E.Location = New System.Drawing.Point(152, 120)
			Me.btn4E.Name = "btn4E"
			Me.btn4E.Size = New System.Drawing.Size(32, 32)
			Me.btn4E.TabIndex = 31
			Me.btn4E.Text = "5"
			'
			'btn4D
			'
			Me.btn4D.Location = New System.Drawing.Point(120, 120)
			Me.btn4D.Name = "btn4D"
			Me.btn4D.Size = New System.Drawing.Size(32, 32)
			Me.btn4D.TabIndex = 30
			Me.btn4D.Text = "4"
			'
			'btn4C
			'
			Me.btn4C.Location = New System.Drawing.Point(88, 120)
			Me.btn4C.Name = "btn4C"
			Me.btn4C.Size = New System.Drawing.Size(32, 32)
			Me.btn4C.TabIndex = 29
			Me.btn4C.Text = "3"
			'
			'btn4B
			'
			Me.btn4B.Location = New System.Drawing.Point(56, 120)
			Me.btn4B.Name = "btn4B"
			Me.btn4B.Size = New System.Drawing.Size(32, 32)
			Me.btn4B.TabIndex = 28
			Me.btn4B.Text = "2"
			'
			'btn4A
			'
			Me.btn4A.Location = New System.Drawing.Point(24, 120)
			Me.btn4A.Name = "btn4A"
			Me.btn4A.Size = New System.Drawing.Size(32, 32)
			Me.btn4A.TabIndex = 27
			Me.btn4A.Text = "1"
			'
			'btn5I
			'
			Me.btn5I.Location = New System.Drawing.Point(280, 152)
			Me.btn5I.Name = "btn5I"
			Me.btn5I.Size = New System.Drawing.Size(32, 32)
			Me.btn5I.TabIndex = 44
			Me.btn5I.Text = "9"
			'
			'btn5H
			'
			Me.btn5H.Location = New System.Drawing.Point(248, 152)
			Me.btn5H.Name = "btn5H"
			Me.btn5H.Size = New System.Drawing.Size(32, 32)
			Me.btn5H.TabIndex = 43
			Me.btn5H.Text = "8"
			'
			'btn5G
			'
			Me.btn5G.Location = New System.Drawing.Point(216, 152)
			Me.btn5G.Name = "btn5G"
			Me.btn5G.Size = New System.Drawing.Size(32, 32)
			Me.btn5G.TabIndex = 42
			Me.btn5G.Text = "7"
			'
			'btn5F
			'
			Me.btn5F.Location = New System.Drawing.Point(184, 152)
			Me.btn5F.Name = "btn5F"
			Me.btn5F.Size = New System.Drawing.Size(32, 32)
			Me.btn5F.TabIndex = 41
			Me.btn5F.Text = "6"
			'
			'btn5E
			'
			Me.btn5E.Location = New System.Drawing.Point(152, 152)
			Me.btn5E.Name = "btn5E"
			Me.btn5E.Size = New System.Drawing.Size(32, 32)
			Me.btn5E.TabIndex = 40
			Me.btn5E.Text = "5"
			'
			'btn5D
			'
			Me.btn5D.Location = New System.Drawing.Point(120, 152)
			Me.btn5D.Name = "btn5D"
			Me.btn5D.Size = New System.Drawing.Size(32, 32)
			Me.btn5D.TabIndex = 39
			Me.btn5D.Text = "4"
			'
			'btn5C
			'
			Me.btn5C.Location = New System.Drawing.Point(88, 152)
			Me.btn5C.Name = "btn5C"
			Me.btn5C.Size = New System.Drawing.Size(32, 32)
			Me.btn5C.TabIndex = 38
			Me.btn5C.Text = "3"
			'
			'btn5B
			'
			Me.btn5B.Location = New System.Drawing.Point(56, 152)
			Me.btn5B.Name = "btn5B"
			Me.btn5B.Size = New System.Drawing.Size(32, 32)
			Me.btn5B.TabIndex = 37
			Me.btn5B.Text = "2"
			'
			'btn5A
			'
			Me.btn5A.Location = New System.Drawing.Point(24, 152)
			Me.btn5A.Name = "btn5A"
			Me.btn5A.Size = New System.Drawing.Size(32, 32)
			Me.btn5A.TabIndex = 36
			Me.btn5A.Text = "1"
			'
			'btn6I
			'
			Me.btn6I.Location = New System.Drawing.Point(280, 184)
			Me.btn6I.Name = "btn6I"
			Me.btn6I.Size = New System.Drawing.Size(32, 32)
			Me.btn6I.TabIndex = 53
			Me.btn6I.Text = "9"
			'
			'btn6H
			'
			Me.btn6H.Location = New System.Drawing.Point(248, 184)
			Me.btn6H.Name = "btn6H"
			Me.btn6H.Size = New System.Drawing.Size(32, 32)
			Me.btn6H.TabIndex = 52
			Me.btn6H.Text = "8"
			'
			'btn6G
			'
			Me.btn6G.Location = New System.Drawing.Point(216, 184)
			Me.btn6G.Name = "btn6G"
			Me.btn6G.Size = New System.Drawing.Size(32, 32)
			Me.btn6G.TabIndex = 51
			Me.btn6G.Text = "7"
			'
			'btn6F
			'
			Me.btn6F.Location = New System.Drawing.Point(184, 184)
			Me.btn6F.Name = "btn6F"
			Me.btn6F.Size = New System.Drawing.Size(32, 32)
			Me.btn6F.TabIndex = 50
			Me.btn6F.Text = "6"
			'
			'btn6E
			'
			Me.btn6E.Location = New System.Drawing.Point(152, 184)
			Me.btn6E.Name = "btn6E"
			Me.btn6E.Size = New System.Drawing.Size(32, 32)
			Me.btn6E.TabIndex = 49
			Me.btn6E.Text = "5"
			'
			'btn6D
			'
			Me.btn6D.Location = New System.Drawing.Point(120, 184)
			Me.btn6D.Name = "btn6D"
			Me.btn6D.Size = New System.Drawing.Size(32, 32)
			Me.btn6D.TabIndex = 48
			Me.btn6D.Text = "4"
			'
			'btn6C
			'
			Me.btn6C.Location = New System.Drawing.Point(88, 184)
			Me.btn6C.Name = "btn6C"
			Me.btn6C.Size = New System.Drawing.Size(32, 32)
			Me.btn6C.TabIndex = 47
			Me.btn6C.Text = "3"
			'
			'btn6B
			'
			Me.btn6B.Location = New System.Drawing.Point(56, 184)
			Me.btn6B.Name = "btn6B"
			Me.btn6B.Size = New System.Drawing.Size(32, 32)
			Me.btn6B.TabIndex = 46
			Me.btn6B.Text = "2"
			'
			'btn6A
			'
			Me.btn6A.Location = New System.Drawing.Point(24, 184)
			Me.btn6A.Name = "btn6A"
			Me.btn6A.Size = New System.Drawing.Size(32, 32)
			Me.btn6A.TabIndex = 45
			Me.btn6A.Text = "1"
			'
			'btn7I
			'
			Me.btn7I.Location = New System.Drawing.Point(280, 216)
			Me.btn7I.Name = "btn7I"
			Me.btn7I.Size = New System.Drawing.Size(32, 32)
			Me.btn7I.TabIndex = 62
			Me.btn7I.Text = "9"
			'
			'btn7H
			'
			Me.btn7H.Location = New System.Drawing.Point(248, 216)
			Me.btn7H.Name = "btn7H"
			Me.btn7H.Size = New System.Drawing.Size(32, 32)
			Me.btn7H.TabIndex = 61
			Me.btn7H.Text = "8"
			'
			'btn7G
			'
			Me.btn7G.Location = New System.Drawing.Point(216, 216)
			Me.btn7G.Name = "btn7G"
			Me.btn7G.Size = New System.Drawing.Size(32, 32)
			Me.btn7G.TabIndex = 60
			Me.btn7G.Text = "7"
			'
			'btn7F
			'
			Me.btn7F.Location = New System.Drawing.Point(184, 216)
			Me.btn7F.Name = "btn7F"
			Me.btn7F.Size = New System.Drawing.Size(32, 32)
			Me.btn7F.TabIndex = 59
			Me.btn7F.Text = "6"
			'
			'btn7E
			'
			Me.btn7E.Location = New System.Drawing.Point(152, 216)
			Me.btn7E.Name = "btn7E"
			Me.btn7E.Size = New System.Drawing.Size(32, 32)
			Me.btn7E.TabIndex = 58
			Me.btn7E.Text = "5"
			'
			'btn7D
			'
			Me.btn7D.Location = New System.Drawing.Point(120, 216)
			Me.btn7D.Name = "btn7D"
			Me.btn7D.Size = New System.Drawing.Size(32, 32)
			Me.btn7D.TabIndex = 57
			Me.btn7D.Text = "4"
			'
			'btn7C
			'
			Me.btn7C.Location = New System.Drawing.Point(88, 216)
			Me.btn7C.Name = "btn7C"
			Me.btn7C.Size = New System.Drawing.Size(32, 32)
			Me.btn7C.TabIndex = 56
			Me.btn7C.Text = "3"
			'
			'btn7B
			'
			Me.btn7B.Location = New System.Drawing.Point(56, 216)
			Me.btn7B.Name = "btn7B"
			Me.btn7B.Size = New System.Drawing.Size(32, 32)
			Me.btn7B.TabIndex = 55
			Me.btn7B.Text = "2"
			'
			'btn7A
			'
			Me.btn7A.Location = New System.Drawing.Point(24, 216)
			Me.btn7A.Name = "btn7A"
			Me.btn7A.Size = New System.Drawing.Size(32, 32)
			Me.btn7A.TabIndex = 54
			Me.btn7A.Text = "1"
			'
			'btn8I
			'
			Me.btn8I.Location = New System.Drawing.Point(280, 248)
			Me.btn8I.Name = "btn8I"
			Me.btn8I.Size = New System.Drawing.Size(32, 32)
			Me.btn8I.TabIndex = 71
			Me.btn8I.Text = "9"
			'
			'btn8H
			'
			Me.btn8H.Location = New System.Drawing.Point(248, 248)
			Me.btn8H.Name = "btn8H"
			Me.btn8H.Size = New System.Drawing.Size(32, 32)
			Me.btn8H.TabIndex = 70
			Me.btn8H.Text = "8"
			'
			'btn8G
			'
			Me.btn8G.Location = New System.Drawing.Point(216, 248)
			Me.btn8G.Name = "btn8G"
			Me.btn8G.Size = New System.Drawing.Size(32, 32)
			Me.btn8G.TabIndex = 69
			Me.btn8G.Text = "7"
			'
			'btn8F
			'
			Me.btn8F.Location = New System.Drawing.Point(184, 248)
			Me.btn8F.Name = "btn8F"
			Me.btn8F.Size = New System.Drawing.Size(32, 32)
			Me.btn8F.TabIndex = 68
			Me.btn8F.Text = "6"
			'
			'btn8E
			'
			Me.btn8E.Location = New System.Drawing.Point(152, 248)
			Me.btn8E.Name = "btn8E"
			Me.btn8E.Size = New System.Drawing.Size(32, 32)
			Me.btn8E.TabIndex = 67
			Me.btn8E.Text = "5"
			'
			'btn8D
			'
			Me.btn8D.Location = New System.Drawing.Point(120, 248)
			Me.btn8D.Name = "btn8D"
			Me.btn8D.Size = New System.Drawing.Size(32, 32)
			Me.btn8D.TabIndex = 66
			Me.btn8D.Text = "4"
			'
			'btn8C
			'
			Me.btn8C.Location = New System.Drawing.Point(88, 248)
			Me.btn8C.Name = "btn8C"
			Me.btn8C.Size = New System.Drawing.Size(32, 32)
			Me.btn8C.TabIndex = 65
			Me.btn8C.Text = "3"
			'
			'btn8B
			'
			Me.btn8B.Location = New System.Drawing.Point(56, 248)
			Me.btn8B.Name = "btn8B"
			Me.btn8B.Size = New System.Drawing.Size(32, 32)
			Me.btn8B.TabIndex = 64
			Me.btn8B.Text = "2"
			'
			'btn8A
			'
			Me.btn8A.Location = New System.Drawing.Point(24, 248)
			Me.btn8A.Name = "btn8A"
			Me.btn8A.Size = New System.Drawing.Size(32, 32)
			Me.btn8A.TabIndex = 63
			Me.btn8A.Text = "1"
			'
			'btn9I
			'
			Me.btn9I.Location = New System.Drawing.Point(280, 280)
			Me.btn9I.Name = "btn9I"
			Me.btn9I.Size = New System.Drawing.Size(32, 32)
			Me.btn9I.TabIndex = 80
			Me.btn9I.Text = "9"
			'
			'btn9H
			'
			Me.btn9H.Location = New System.Drawing.Point(248, 280)
			Me.btn9H.Name = "btn9H"
			Me.btn9H.Size = New System.Drawing.Size(32, 32)
			Me.btn9H.TabIndex = 79
			Me.btn9H.Text = "8"
			'
			'btn9G
			'
			Me.btn9G.Location = New System.Drawing.Point(216, 280)
			Me.btn9G.Name = "btn9G"
			Me.btn9G.Size = New System.Drawing.Size(32, 32)
			Me.btn9G.TabIndex = 78
			Me.btn9G.Text = "7"
			'
			'btn9F
			'
			Me.btn9F.Location = New System.Drawing.Point(184, 280)
			Me.btn9F.Name = "btn9F"
			Me.btn9F.Size = New System.Drawing.Size(32, 32)
			Me.btn9F.TabIndex = 77
			Me.btn9F.Text = "6"
			'
			'btn9E
			'
			Me.btn9E.Location = New System.Drawing.Point(152, 280)
			Me.btn9E.Name = "btn9E"
			Me.btn9E.Size = New System.Drawing.Size(32, 32)
			Me.btn9E.TabIndex = 76
			Me.btn9E.Text = "5"
			'
			'btn9D
			'
			Me.btn9D.Location = New System.Drawing.Point(120, 280)
			Me.btn9D.Name = "btn9D"
			Me.btn9D.Size = New System.Drawing.Size(32, 32)
			Me.btn9D.TabIndex = 75
			Me.btn9D.Text = "4"
			'
			'btn9C
			'
			Me.btn9C.Location = New System.Drawing.Point(88, 280)
			Me.btn9C.Name = "btn9C"
			Me.btn9C.Size = New System.Drawing.Size(32, 32)
			Me.btn9C.TabIndex = 74
			Me.btn9C.Text = "3"
			'
			'btn9B
			'
			Me.btn9B.Location = New System.Drawing.Point(56, 280)
			Me.btn9B.Name = "btn9B"
			Me.btn9B.Size = New System.Drawing.Size(32, 32)
			Me.btn9B.TabIndex = 73
			Me.btn9B.Text = "2"
			'
			'btn9A
			'
			Me.btn9A.Location = New System.Drawing.Point(24, 280)
			Me.btn9A.Name = "btn9A"
			Me.btn9A.Size = New System.Drawing.Size(32, 32)
			Me.btn9A.TabIndex = 72
			Me.btn9A.Text = "1"
			'
			'BoardBox
			'
			Me.BoardBox.Controls.Add(Me.btn1A)
			Me.BoardBox.Controls.Add(Me.btn1B)
			Me.BoardBox.Controls.Add(Me.btn1C)
			Me.BoardBox.Controls.Add(Me.btn1D)
			Me.BoardBox.Controls.Add(Me.btn1E)
			Me.BoardBox.Controls.Add(Me.btn1F)
			Me.BoardBox.Controls.Add(Me.btn1G)
			Me.BoardBox.Controls.Add(Me.btn1H)
			Me.BoardBox.Controls.Add(Me.btn1I)
			Me.BoardBox.Controls.Add(Me.btn2A)
			Me.BoardBox.Controls.Add(Me.btn2B)
			Me.BoardBox.Controls.Add(Me.btn2C)
			Me.BoardBox.Controls.Add(Me.btn2D)
			Me.BoardBox.Controls.Add(Me.btn2E)
			Me.BoardBox.Controls.Add(Me.btn2F)
			Me.BoardBox.Controls.Add(Me.btn2G)
			Me.BoardBox.Controls.Add(Me.btn2H)
			Me.BoardBox.Controls.Add(Me.btn2I)
			Me.BoardBox.Controls.Add(Me.btn3A)
			Me.BoardBox.Controls.Add(Me.btn3B)
			Me.BoardBox.Controls.Add(Me.btn3C)
			Me.BoardBox.Controls.Add(Me.btn3D)
			Me.BoardBox.Controls.Add(Me.btn3E)
			Me.BoardBox.Controls.Add(Me.btn3F)
			Me.BoardBox.Controls.Add(Me.btn3G)
			Me.BoardBox.Controls.Add(Me.btn3H)
			Me.BoardBox.Controls.Add(Me.btn3I)
			Me.BoardBox.Controls.Add(Me.btn4A)
			Me.BoardBox.Controls.Add(Me.btn4B)
			Me.BoardBox.Controls.Add(Me.btn4C)
			Me.BoardBox.Controls.Add(Me.btn4D)
			Me.BoardBox.Controls.Add(Me.btn4E)
			Me.BoardBox.Controls.Add(Me.btn4F)
			Me.BoardBox.Controls.Add(Me.btn4G)
			Me.BoardBox.Controls.Add(Me.btn4H)
			Me.BoardBox.Controls.Add(Me.btn4I)
			Me.BoardBox.Controls.Add(Me.btn5A)
			Me.BoardBox.Controls.Add(Me.btn5B)
			Me.BoardBox.Controls.Add(Me.btn5C)
			Me.BoardBox.Controls.Add(Me.btn5D)
			Me.BoardBox.Controls.Add(Me.btn5E)
			Me.BoardBox.Controls.Add(Me.btn5F)
			Me.BoardBox.Controls.Add(Me.btn5G)
			Me.BoardBox.Controls.Add(Me.btn5H)
			Me.BoardBox.Controls.Add(Me.btn5I)
			Me.BoardBox.Controls.Add(Me.btn6A)
			Me.BoardBox.Controls.Add(Me.btn6B)
			Me.BoardBox.Controls.Add(Me.btn6C)
			Me.BoardBox.Controls.Add(Me.btn6D)
			Me.BoardBox.Controls.Add(Me.btn6E)
			Me.BoardBox.Controls.Add(Me.btn6F)
			Me.BoardBox.Controls.Add(Me.btn6G)
			Me.BoardBox.Controls.Add(Me.btn6H)
			Me.BoardBox.Controls.Add(Me.btn6I)
			Me.BoardBox.Controls.Add(Me.btn7A)
			Me.BoardBox.Controls.Add(Me.btn7B)
			Me.BoardBox.Controls.Add(Me.btn7C)
			Me.BoardBox.Controls.Add(Me.btn7D)
			Me.BoardBox.Controls.Add(Me.btn7E)
			Me.BoardBox.Controls.Add(Me.btn7F)
			Me.BoardBox.Controls.Add(Me.btn7G)
			Me.BoardBox.Controls.Add(Me.btn7H)
			Me.BoardBox.Controls.Add(Me.btn7I)
			Me.BoardBox.Controls.Add(Me.btn8A)
			Me.BoardBox.Controls.Add(Me.btn8B)
			Me.BoardBox.Controls.Add(Me.btn8C)
			Me.BoardBox.Controls.Add(Me.btn8D)
			Me.BoardBox.Controls.Add(Me.btn8E)
			Me.BoardBox.Controls.Add(Me.btn8F)
			Me.BoardBox.Controls.Add(Me.btn8G)
			Me.BoardBox.Controls.Add(Me.btn8H)
			Me.BoardBox.Controls.Add(Me.btn8I)
			Me.BoardBox.Controls.Add(Me.btn9A)
			Me.BoardBox.Controls.Add(Me.btn9B)
			Me.BoardBox.Controls.Add(Me.btn9C)
			Me.BoardBox.Controls.Add(Me.btn9D)
			Me.BoardBox.Controls.Add(Me.btn9E)
			Me.BoardBox.Controls.Add(Me.btn9F)
			Me.BoardBox.Controls.Add(Me.btn9G)
			Me.BoardBox.Controls.Add(Me.btn9H)
			Me.BoardBox.Controls.Add(Me.btn9I)
			Me.BoardBox.Location = New System.Drawing.Point(16, 16)
			Me.BoardBox.Name = "BoardBox"
			Me.BoardBox.Size = New System.Drawing.Size(336, 336)
			Me.BoardBox.TabIndex = 82
			Me.BoardBox.TabStop = False
			Me.BoardBox.Text = "Board"
			'
			'lstGameText
			'
			Me.lstGameText.Location = New System.Drawing.Point(368, 24)
			Me.lstGameText.Name = "lstGameText"
			Me.lstGameText.Size = New System.Drawing.Size(288, 316)
			Me.lstGameText.TabIndex = 83
			'
			'btnModerate
			'
			Me.btnModerate.Location = New System.Drawing.Point(152, 128)
			Me.btnModerate.Name = "btnModerate"
			Me.btnModerate.Size = New System.Drawing.Size(72, 48)
			Me.btnModerate.TabIndex = 84
			Me.btnModerate.Text = "&Moderate"
			'
			'btnHard
			'
			Me.btnHard.Location = New System.Drawing.Point(152, 184)
			Me.btnHard.Name = "btnHard"
			Me.btnHard.Size = New System.Drawing.Size(72, 48)
			Me.btnHard.TabIndex = 85
			Me.btnHard.Text = "&Hard"
			'
			'btnEasy
			'
			Me.btnEasy.Location = New System.Drawing.Point(152, 72)
			Me.btnEasy.Name = "btnEasy"
			Me.btnEasy.Size = New System.Drawing.Size(72, 48)
			Me.btnEasy.TabIndex = 86
			Me.btnEasy.Text = "&Easy"
			'
			'btnVeryHard
			'
			Me.btnVeryHard.Location = New System.Drawing.Point(152, 240)
			Me.btnVeryHard.Name = "btnVeryHard"
			Me.btnVeryHard.Size = New System.Drawing.Size(72, 48)
			Me.btnVeryHard.TabIndex = 87
			Me.btnVeryHard.Text = "&Very Hard"
			'
			'Form1
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(672, 374)
			Me.Controls.Add(Me.btnVeryHard)
			Me.Controls.Add(Me.btnEasy)
			Me.Controls.Add(Me.btnHard)
			Me.Controls.Add(Me.btnModerate)
			Me.Controls.Add(Me.lstGameText)
			Me.Controls.Add(Me.BoardBox)
			Me.Name = "Form1"
			Me.Text = "Button Bash"
			Me.BoardBox.ResumeLayout(False)
			Me.ResumeLayout(False)

		End Sub

	End Class
End Namespace
