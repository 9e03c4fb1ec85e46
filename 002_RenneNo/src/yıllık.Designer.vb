<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class yıllık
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.baslik = New System.Windows.Forms.Label()
        Me.liste = New System.Windows.Forms.ListView()
        Me.tarih = New System.Windows.Forms.ColumnHeader()
        Me.maks = New System.Windows.Forms.ColumnHeader()
        Me.maksaat = New System.Windows.Forms.ColumnHeader()
        Me.min = New System.Windows.Forms.ColumnHeader()
        Me.minsaat = New System.Windows.Forms.ColumnHeader()
        Me.ort = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'baslik
        '
        Me.baslik.Dock = System.Windows.Forms.DockStyle.Top
        Me.baslik.Name = "baslik"
        Me.baslik.Padding = New System.Windows.Forms.Padding(4)
        Me.baslik.Size = New System.Drawing.Size(640, 60)
        '
        'liste
        '
        Me.liste.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.tarih, Me.maks, Me.maksaat, Me.min, Me.minsaat, Me.ort})
        Me.liste.Dock = System.Windows.Forms.DockStyle.Fill
        Me.liste.FullRowSelect = True
        Me.liste.GridLines = True
        Me.liste.Name = "liste"
        Me.liste.View = System.Windows.Forms.View.Details
        '
        Me.tarih.Text = "Tarih"
        Me.tarih.Width = 90
        Me.maks.Text = "Maks."
        Me.maks.Width = 100
        Me.maksaat.Text = "Saati"
        Me.min.Text = "Min."
        Me.min.Width = 100
        Me.minsaat.Text = "Saati"
        Me.ort.Text = "Ortalama"
        Me.ort.Width = 100
        '
        'yıllık
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 560)
        Me.Controls.Add(Me.liste)
        Me.Controls.Add(Me.baslik)
        Me.Name = "yıllık"
        Me.ShowIcon = False
        Me.Text = "Su Yıllığı"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents baslik As System.Windows.Forms.Label
    Friend WithEvents liste As System.Windows.Forms.ListView
    Friend WithEvents tarih As System.Windows.Forms.ColumnHeader
    Friend WithEvents maks As System.Windows.Forms.ColumnHeader
    Friend WithEvents maksaat As System.Windows.Forms.ColumnHeader
    Friend WithEvents min As System.Windows.Forms.ColumnHeader
    Friend WithEvents minsaat As System.Windows.Forms.ColumnHeader
    Friend WithEvents ort As System.Windows.Forms.ColumnHeader
End Class
