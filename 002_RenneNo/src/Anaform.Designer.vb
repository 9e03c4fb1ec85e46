<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Anaform
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DosyaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuYıllığıDosyasıAçToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuYıllığıDosyasıToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DışaAktarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ÇıktıAlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ÇıkışToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YardımToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Ofd = New System.Windows.Forms.OpenFileDialog()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.sayfatext = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.DSİSuYıllığıDosyasıAçToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DosyaToolStripMenuItem, Me.YardımToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MenuStrip1.Size = New System.Drawing.Size(654, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DosyaToolStripMenuItem
        '
        Me.DosyaToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SuYıllığıDosyasıAçToolStripMenuItem, Me.ToolStripSeparator2, Me.DışaAktarToolStripMenuItem, Me.ToolStripSeparator3, Me.ÇıktıAlToolStripMenuItem, Me.ToolStripSeparator1, Me.ÇıkışToolStripMenuItem})
        Me.DosyaToolStripMenuItem.Name = "DosyaToolStripMenuItem"
        Me.DosyaToolStripMenuItem.Size = New System.Drawing.Size(49, 20)
        Me.DosyaToolStripMenuItem.Text = "Dosya"
        '
        'SuYıllığıDosyasıAçToolStripMenuItem
        '
        Me.SuYıllığıDosyasıAçToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SuYıllığıDosyasıToolStripMenuItem, Me.DSİSuYıllığıDosyasıAçToolStripMenuItem})
        Me.SuYıllığıDosyasıAçToolStripMenuItem.Name = "SuYıllığıDosyasıAçToolStripMenuItem"
        Me.SuYıllığıDosyasıAçToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SuYıllığıDosyasıAçToolStripMenuItem.Text = "Aç"
        '
        'SuYıllığıDosyasıToolStripMenuItem
        '
        Me.SuYıllığıDosyasıToolStripMenuItem.Name = "SuYıllığıDosyasıToolStripMenuItem"
        Me.SuYıllığıDosyasıToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.SuYıllığıDosyasıToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SuYıllığıDosyasıToolStripMenuItem.Text = "Su Yıllığı Dosyası"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'DışaAktarToolStripMenuItem
        '
        Me.DışaAktarToolStripMenuItem.Name = "DışaAktarToolStripMenuItem"
        Me.DışaAktarToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DışaAktarToolStripMenuItem.Text = "Dışa A&ktar"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(149, 6)
        '
        'ÇıktıAlToolStripMenuItem
        '
        Me.ÇıktıAlToolStripMenuItem.Name = "ÇıktıAlToolStripMenuItem"
        Me.ÇıktıAlToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ÇıktıAlToolStripMenuItem.Text = "Çıktı A&l"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'ÇıkışToolStripMenuItem
        '
        Me.ÇıkışToolStripMenuItem.Name = "ÇıkışToolStripMenuItem"
        Me.ÇıkışToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ÇıkışToolStripMenuItem.Text = "Çıkış"
        '
        'YardımToolStripMenuItem
        '
        Me.YardımToolStripMenuItem.Name = "YardımToolStripMenuItem"
        Me.YardımToolStripMenuItem.Size = New System.Drawing.Size(51, 20)
        Me.YardımToolStripMenuItem.Text = "Yardım"
        '
        'Ofd
        '
        Me.Ofd.FileName = "Ixvemex Su Yıllığı Dosyaları"
        Me.Ofd.Filter = "Su Yıllığı Dosyası|*.ard|Bütün Dosyalar|*.*"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.sayfatext, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 430)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(654, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'sayfatext
        '
        Me.sayfatext.Name = "sayfatext"
        Me.sayfatext.Size = New System.Drawing.Size(35, 17)
        Me.sayfatext.Text = "Sayfa"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(34, 17)
        Me.ToolStripStatusLabel3.Text = "         "
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(316, 329)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(293, 69)
        Me.ListBox1.TabIndex = 6
        Me.ListBox1.Visible = False
        '
        'DSİSuYıllığıDosyasıAçToolStripMenuItem
        '
        Me.DSİSuYıllığıDosyasıAçToolStripMenuItem.Name = "DSİSuYıllığıDosyasıAçToolStripMenuItem"
        Me.DSİSuYıllığıDosyasıAçToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.DSİSuYıllığıDosyasıAçToolStripMenuItem.Text = "DSİ Su Yıllığı Dosyası Aç"
        '
        'Anaform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(654, 452)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.HelpButton = True
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Anaform"
        Me.ShowIcon = False
        Me.Text = "Ixvemex Su Yıllığı İnceleme Programı"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DosyaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SuYıllığıDosyasıAçToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ÇıkışToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents YardımToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DışaAktarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ÇıktıAlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SuYıllığıDosyasıToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents sayfatext As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DSİSuYıllığıDosyasıAçToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
