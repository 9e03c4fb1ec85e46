''' <summary>
''' Serves as the main window: it opens water-year files in yıllık forms and exports or prints the
''' text of the last one open. Each open path points tanım at the file's folder through yenile, then
''' gives the form its tip1 mode and file path before showing it. tanım is loaded once at start-up
''' and kept hidden. Printing splits yıllık.Metin into the shared satırlar array, and Sayfa draws
''' pages from it while satır carries the position between pages.
''' </summary>
Public Class Anaform


    Private Sub SuYıllığıDosyasıToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SuYıllığıDosyasıToolStripMenuItem.Click
        Dim y As New yıllık()
        If Ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            y.tip1 = False
            ' The folder keeps its trailing backslash: for "C:\veri\a.txt" (13 chars) minus
            ' "a.txt" (5), Mid takes the first 8 chars, "C:\veri\".
            tanım.yenile(Mid(Ofd.FileName, 1, Ofd.FileName.Length - Ofd.SafeFileName.Length))
            y.dosya = Ofd.FileName
            y.Show()
        End If
    End Sub

    Private Sub Anaform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ListBox1.DataSource = Environment.GetCommandLineArgs()
        ' tanım is loaded here but stays hidden.
        tanım.Show()
        tanım.Visible = False
        ' Item 0 is the program's own path, so a count of 2 means exactly one argument, taken as
        ' the file to open.
        If ListBox1.Items.Count = 2 Then
            ListBox1.SelectedIndex = 1
            ' Appends a backslash so the path has the same form as the menu handlers pass.
            ' The definitions come from the file's own folder, as when the menu opens it.
            tanım.yenile(IO.Path.GetDirectoryName(IO.Path.GetFullPath(ListBox1.Text)) + "\")
            Me.Text = My.Computer.FileSystem.CurrentDirectory
            ' Unlike the menu handlers, this uses the default yıllık instance rather than a new
            ' one.
            yıllık.tip1 = False
            yıllık.dosya = ListBox1.Text
            yıllık.Show()
        End If

    End Sub

    Private Sub YardımToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YardımToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

    Private Sub DSİSuYıllığıDosyasıAçToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DSİSuYıllığıDosyasıAçToolStripMenuItem.Click
        Dim y As New yıllık()
        If Ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' tip1 True is the only difference from the other open command.
            y.tip1 = True
            tanım.yenile(Mid(Ofd.FileName, 1, Ofd.FileName.Length - Ofd.SafeFileName.Length))
            y.dosya = Ofd.FileName
            y.Show()
            y.tip1 = True
        End If
    End Sub

    ''' <summary>
    ''' Print state shared by ÇıktıAl and Sayfa: the split lines and the index of the next line to
    ''' draw.
    ''' </summary>
    Private satırlar() As String, satır As Integer

    ''' <summary>
    ''' Saves the last opened water-year table (yıllık.Metin) to a text file the user names.
    ''' </summary>
    Private Sub DışaAktarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DışaAktarToolStripMenuItem.Click
        ' With no yıllık form open, y is Nothing and no dialog appears.
        Dim y = Application.OpenForms.OfType(Of yıllık)().LastOrDefault()
        Dim sfd As New SaveFileDialog With {.Filter = "Metin Dosyası|*.txt|Bütün Dosyalar|*.*"}
        If y IsNot Nothing AndAlso sfd.ShowDialog = Windows.Forms.DialogResult.OK Then
            My.Computer.FileSystem.WriteAllText(sfd.FileName, y.Metin, False)
        End If
    End Sub

    ''' <summary>
    ''' Prints the last opened water-year table through a print preview.
    ''' </summary>
    Private Sub ÇıktıAlToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ÇıktıAlToolStripMenuItem.Click
        Dim y = Application.OpenForms.OfType(Of yıllık)().LastOrDefault()
        If y Is Nothing Then Exit Sub
        satırlar = Split(y.Metin, vbCrLf)
        Dim pd As New Printing.PrintDocument
        ' Resetting on BeginPrint makes each run, preview or real print, start again from the
        ' first line.
        AddHandler pd.BeginPrint, Sub() satır = 0
        AddHandler pd.PrintPage, AddressOf Sayfa
        Dim ppd As New PrintPreviewDialog
        ppd.Document = pd
        ppd.ShowDialog()
    End Sub

    Private Sub Sayfa(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        Dim f As New Font("Courier New", 9)
        Dim y As Single = e.MarginBounds.Top
        ' A line is drawn only if its full height fits above the bottom margin.
        Do While satır < satırlar.Length AndAlso y + f.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
            e.Graphics.DrawString(satırlar(satır), f, Brushes.Black, e.MarginBounds.Left, y)
            y += f.GetHeight(e.Graphics)
            satır += 1
        Loop
        ' True makes the framework call Sayfa again, continuing from the saved satır.
        e.HasMorePages = satır < satırlar.Length
    End Sub

    Private Sub ÇıkışToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ÇıkışToolStripMenuItem.Click
        Close()
    End Sub
End Class
