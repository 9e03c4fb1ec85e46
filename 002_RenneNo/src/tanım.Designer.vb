<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class tanım
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dırk1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox
        Me.Dir1 = New Microsoft.VisualBasic.Compatibility.VB6.DirListBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.nkor = New System.Windows.Forms.MaskedTextBox
        Me.dusunce = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.kor = New System.Windows.Forms.TextBox
        Me.actar = New System.Windows.Forms.MaskedTextBox
        Me.isno = New System.Windows.Forms.MaskedTextBox
        Me.dırt = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.dıs = New System.Windows.Forms.MaskedTextBox
        Me.bolnoad = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.telno = New System.Windows.Forms.MaskedTextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.isad = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.suad = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.yagal = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.kot = New System.Windows.Forms.TextBox
        Me.havad = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.fl3t = New System.Windows.Forms.TextBox
        Me.fl2t = New System.Windows.Forms.TextBox
        Me.fl1t = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tarıs = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.fl1 = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.fl3 = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.fl2 = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.TabPage9 = New System.Windows.Forms.TabPage
        Me.Label20 = New System.Windows.Forms.Label
        Me.flttext = New System.Windows.Forms.TextBox
        Me.fltext = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.SuspendLayout()
        '
        'dırk1
        '
        Me.dırk1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dırk1.FormattingEnabled = True
        Me.dırk1.IntegralHeight = False
        Me.dırk1.Location = New System.Drawing.Point(8, 19)
        Me.dırk1.Name = "dırk1"
        Me.dırk1.Size = New System.Drawing.Size(142, 170)
        Me.dırk1.TabIndex = 7
        '
        'Dir1
        '
        Me.Dir1.FormattingEnabled = True
        Me.Dir1.IntegralHeight = False
        Me.Dir1.Location = New System.Drawing.Point(0, 0)
        Me.Dir1.Name = "Dir1"
        Me.Dir1.Size = New System.Drawing.Size(120, 96)
        Me.Dir1.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.CornflowerBlue
        Me.GroupBox1.Controls.Add(Me.nkor)
        Me.GroupBox1.Controls.Add(Me.dusunce)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.kor)
        Me.GroupBox1.Controls.Add(Me.actar)
        Me.GroupBox1.Controls.Add(Me.isno)
        Me.GroupBox1.Controls.Add(Me.dırt)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.dıs)
        Me.GroupBox1.Controls.Add(Me.bolnoad)
        Me.GroupBox1.Controls.Add(Me.dırk1)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.telno)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.isad)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.suad)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.yagal)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.kot)
        Me.GroupBox1.Controls.Add(Me.havad)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(402, 309)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "İstasyon"
        '
        'nkor
        '
        Me.nkor.Location = New System.Drawing.Point(245, 264)
        Me.nkor.Mask = "00,00,00D00,00,00K"
        Me.nkor.Name = "nkor"
        Me.nkor.Size = New System.Drawing.Size(150, 20)
        Me.nkor.TabIndex = 601
        '
        'dusunce
        '
        Me.dusunce.BackColor = System.Drawing.Color.AliceBlue
        Me.dusunce.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dusunce.Location = New System.Drawing.Point(6, 242)
        Me.dusunce.Multiline = True
        Me.dusunce.Name = "dusunce"
        Me.dusunce.Size = New System.Drawing.Size(139, 58)
        Me.dusunce.TabIndex = 600
        Me.dusunce.TabStop = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label19.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label19.Location = New System.Drawing.Point(147, 267)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(92, 15)
        Me.Label19.TabIndex = 37
        Me.Label19.Text = "Nasa Koordinat"
        '
        'kor
        '
        Me.kor.Enabled = False
        Me.kor.Location = New System.Drawing.Point(245, 242)
        Me.kor.Name = "kor"
        Me.kor.Size = New System.Drawing.Size(151, 20)
        Me.kor.TabIndex = 36
        '
        'actar
        '
        Me.actar.Location = New System.Drawing.Point(245, 169)
        Me.actar.Mask = "00/00/0000"
        Me.actar.Name = "actar"
        Me.actar.Size = New System.Drawing.Size(151, 20)
        Me.actar.TabIndex = 35
        Me.actar.ValidatingType = GetType(Date)
        '
        'isno
        '
        Me.isno.Location = New System.Drawing.Point(247, 61)
        Me.isno.Mask = "00-999"
        Me.isno.Name = "isno"
        Me.isno.Size = New System.Drawing.Size(149, 20)
        Me.isno.TabIndex = 31
        '
        'dırt
        '
        Me.dırt.Enabled = False
        Me.dırt.Location = New System.Drawing.Point(8, 195)
        Me.dırt.Name = "dırt"
        Me.dırt.Size = New System.Drawing.Size(142, 20)
        Me.dırt.TabIndex = 29
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(156, 47)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(238, 8)
        Me.GroupBox2.TabIndex = 27
        Me.GroupBox2.TabStop = False
        '
        'dıs
        '
        Me.dıs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.dıs.Location = New System.Drawing.Point(245, 285)
        Me.dıs.Mask = "000"
        Me.dıs.Name = "dıs"
        Me.dıs.Size = New System.Drawing.Size(42, 20)
        Me.dıs.TabIndex = 26
        '
        'bolnoad
        '
        Me.bolnoad.FormattingEnabled = True
        Me.bolnoad.Location = New System.Drawing.Point(245, 142)
        Me.bolnoad.Name = "bolnoad"
        Me.bolnoad.Size = New System.Drawing.Size(151, 21)
        Me.bolnoad.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(57, 226)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(27, 13)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "Not"
        '
        'telno
        '
        Me.telno.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.telno.Location = New System.Drawing.Point(289, 285)
        Me.telno.Mask = "0000-0000000"
        Me.telno.Name = "telno"
        Me.telno.Size = New System.Drawing.Size(107, 20)
        Me.telno.TabIndex = 23
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label11.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label11.Location = New System.Drawing.Point(171, 286)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(67, 15)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Telefon No"
        '
        'isad
        '
        Me.isad.Location = New System.Drawing.Point(245, 114)
        Me.isad.Name = "isad"
        Me.isad.Size = New System.Drawing.Size(151, 20)
        Me.isad.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label4.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label4.Location = New System.Drawing.Point(153, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 15)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "İstasyonun adı"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label5.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label5.Location = New System.Drawing.Point(159, 143)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 15)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Bölge No-Adı"
        '
        'suad
        '
        Me.suad.Location = New System.Drawing.Point(245, 88)
        Me.suad.Name = "suad"
        Me.suad.Size = New System.Drawing.Size(151, 20)
        Me.suad.TabIndex = 8
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label9.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label9.Location = New System.Drawing.Point(178, 244)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 15)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Koordinat"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label3.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label3.Location = New System.Drawing.Point(177, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 15)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Suyun Adı"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(219, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(219, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(286, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Bilgiler"
        '
        'yagal
        '
        Me.yagal.Location = New System.Drawing.Point(245, 219)
        Me.yagal.Name = "yagal"
        Me.yagal.Size = New System.Drawing.Size(151, 20)
        Me.yagal.TabIndex = 19
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label7.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label7.Location = New System.Drawing.Point(169, 170)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 15)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Açılış Tarihi"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label10.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label10.Location = New System.Drawing.Point(134, 220)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(104, 15)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Yağış Alanı (Km2)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label2.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label2.Location = New System.Drawing.Point(168, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 15)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "İstasyon No"
        '
        'kot
        '
        Me.kot.Location = New System.Drawing.Point(245, 195)
        Me.kot.Name = "kot"
        Me.kot.Size = New System.Drawing.Size(151, 20)
        Me.kot.TabIndex = 17
        '
        'havad
        '
        Me.havad.Location = New System.Drawing.Point(245, 27)
        Me.havad.Name = "havad"
        Me.havad.Size = New System.Drawing.Size(151, 20)
        Me.havad.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label1.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label1.Location = New System.Drawing.Point(177, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Havza Adı"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        Me.Label8.ForeColor = System.Drawing.Color.GhostWhite
        Me.Label8.Location = New System.Drawing.Point(188, 196)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 15)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Kot (m.)"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Location = New System.Drawing.Point(-3, -1)
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(882, 344)
        Me.TabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.TabControl1.TabIndex = 9
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.CornflowerBlue
        Me.TabPage2.Controls.Add(Me.fl3t)
        Me.TabPage2.Controls.Add(Me.fl2t)
        Me.TabPage2.Controls.Add(Me.fl1t)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Controls.Add(Me.tarıs)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label13)
        Me.TabPage2.Controls.Add(Me.fl1)
        Me.TabPage2.Controls.Add(Me.fl3)
        Me.TabPage2.Controls.Add(Me.fl2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(874, 318)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Seviye Debi"
        Me.TabPage2.ToolTipText = "Water Level and Debi"
        '
        'fl3t
        '
        Me.fl3t.Enabled = False
        Me.fl3t.Location = New System.Drawing.Point(727, 275)
        Me.fl3t.Name = "fl3t"
        Me.fl3t.Size = New System.Drawing.Size(136, 20)
        Me.fl3t.TabIndex = 31
        '
        'fl2t
        '
        Me.fl2t.Enabled = False
        Me.fl2t.Location = New System.Drawing.Point(575, 275)
        Me.fl2t.Name = "fl2t"
        Me.fl2t.Size = New System.Drawing.Size(136, 20)
        Me.fl2t.TabIndex = 30
        '
        'fl1t
        '
        Me.fl1t.Enabled = False
        Me.fl1t.Location = New System.Drawing.Point(422, 275)
        Me.fl1t.Name = "fl1t"
        Me.fl1t.Size = New System.Drawing.Size(136, 20)
        Me.fl1t.TabIndex = 29
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(575, 13)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(288, 8)
        Me.GroupBox3.TabIndex = 28
        Me.GroupBox3.TabStop = False
        '
        'tarıs
        '
        Me.tarıs.FormattingEnabled = True
        Me.tarıs.Location = New System.Drawing.Point(422, 9)
        Me.tarıs.Name = "tarıs"
        Me.tarıs.Size = New System.Drawing.Size(137, 21)
        Me.tarıs.TabIndex = 15
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial Black", 8.25!)
        Me.Label15.ForeColor = System.Drawing.Color.Lavender
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(743, 39)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(102, 30)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "Limnigraf Anlık " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "     Dosyaları"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial Black", 9.0!)
        Me.Label14.ForeColor = System.Drawing.Color.Lavender
        Me.Label14.Location = New System.Drawing.Point(598, 42)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(92, 17)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "HQ Dosyaları"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial Black", 9.0!)
        Me.Label13.ForeColor = System.Drawing.Color.Lavender
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(425, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(130, 17)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "Su Yıllığı Dosyaları"
        '
        'fl1
        '
        Me.fl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fl1.FormattingEnabled = True
        Me.fl1.Location = New System.Drawing.Point(422, 72)
        Me.fl1.Name = "fl1"
        Me.fl1.Pattern = "*.ard*"
        Me.fl1.Size = New System.Drawing.Size(137, 197)
        Me.fl1.TabIndex = 9
        '
        'fl3
        '
        Me.fl3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fl3.FormattingEnabled = True
        Me.fl3.Location = New System.Drawing.Point(727, 72)
        Me.fl3.Name = "fl3"
        Me.fl3.Pattern = "*.Sev*"
        Me.fl3.Size = New System.Drawing.Size(136, 197)
        Me.fl3.TabIndex = 11
        '
        'fl2
        '
        Me.fl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fl2.FormattingEnabled = True
        Me.fl2.Location = New System.Drawing.Point(575, 72)
        Me.fl2.Name = "fl2"
        Me.fl2.Pattern = "*.HQ*"
        Me.fl2.Size = New System.Drawing.Size(136, 197)
        Me.fl2.TabIndex = 10
        '
        'TabPage9
        '
        Me.TabPage9.BackColor = System.Drawing.Color.CornflowerBlue
        Me.TabPage9.Controls.Add(Me.Label20)
        Me.TabPage9.Controls.Add(Me.flttext)
        Me.TabPage9.Controls.Add(Me.fltext)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage9.Size = New System.Drawing.Size(874, 318)
        Me.TabPage9.TabIndex = 8
        Me.TabPage9.Text = "Diğer"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Arial Black", 9.0!)
        Me.Label20.ForeColor = System.Drawing.Color.Lavender
        Me.Label20.Location = New System.Drawing.Point(414, 7)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(108, 17)
        Me.Label20.TabIndex = 36
        Me.Label20.Text = "The Other Files"
        '
        'flttext
        '
        Me.flttext.Enabled = False
        Me.flttext.Location = New System.Drawing.Point(667, 285)
        Me.flttext.Name = "flttext"
        Me.flttext.Size = New System.Drawing.Size(199, 20)
        Me.flttext.TabIndex = 35
        '
        'fltext
        '
        Me.fltext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.fltext.FormattingEnabled = True
        Me.fltext.Location = New System.Drawing.Point(414, 32)
        Me.fltext.Name = "fltext"
        Me.fltext.Pattern = "*.txt;*.Xls;*.xml;*.dat;*.04M;*.ods;*.enk;*.pzip"
        Me.fltext.Size = New System.Drawing.Size(454, 275)
        Me.fltext.TabIndex = 34
        '
        'tanım
        '
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(876, 340)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(882, 365)
        Me.MinimizeBox = False
        Me.Name = "tanım"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents isad As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents suad As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents havad As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents yagal As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents kot As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents bolnoad As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents telno As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents Dir1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Friend WithEvents tarıs As System.Windows.Forms.ComboBox
    Friend WithEvents dıs As System.Windows.Forms.MaskedTextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents dırt As System.Windows.Forms.TextBox
    Friend WithEvents fl3t As System.Windows.Forms.TextBox
    Friend WithEvents fl2t As System.Windows.Forms.TextBox
    Friend WithEvents fl1t As System.Windows.Forms.TextBox
    Public WithEvents fl1 As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Public WithEvents fl3 As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Public WithEvents fl2 As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Friend WithEvents isno As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dusunce As System.Windows.Forms.TextBox
    Friend WithEvents actar As System.Windows.Forms.MaskedTextBox
    Friend WithEvents kor As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents dırk1 As Microsoft.VisualBasic.Compatibility.VB6.DirListBox
    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents flttext As System.Windows.Forms.TextBox
    Public WithEvents fltext As Microsoft.VisualBasic.Compatibility.VB6.FileListBox
    Friend WithEvents nkor As System.Windows.Forms.MaskedTextBox
End Class
