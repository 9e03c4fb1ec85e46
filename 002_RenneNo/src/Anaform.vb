Public Class Anaform


    Private Sub SuYıllığıDosyasıToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SuYıllığıDosyasıToolStripMenuItem.Click
        Dim x As New yıllık()
        If Ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            x.tip1 = False
            ' Cuts the file name off the full path, leaving the folder with its trailing
            ' backslash, e.g. "C:\data\a.ard" (13) minus "a.ard" (5) gives "C:\data\".
            tanım.yenile(Mid(Ofd.FileName, 1, Ofd.FileName.Length - Ofd.SafeFileName.Length))
            x.dosya = Ofd.FileName
            x.Show()
        End If
    End Sub

    Private Sub Anaform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ListBox1.DataSource = Environment.GetCommandLineArgs()
        tanım.Show()
        tanım.Visible = False
        ' Element 0 is the program path, so a count of 2 means exactly one argument was passed;
        ' selecting index 1 makes ListBox1.Text return that argument.
        If ListBox1.Items.Count = 2 Then
            ListBox1.SelectedIndex = 1
            ' Appends a backslash so the path has the same form as the menu handlers pass.
            tanım.yenile(My.Computer.FileSystem.CurrentDirectory + "\")
            Me.Text = My.Computer.FileSystem.CurrentDirectory
            yıllık.tip1 = False
            yıllık.dosya = ListBox1.Text
            yıllık.Show()
        End If

    End Sub

    Private Sub YardımToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YardımToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

    Private Sub DSİSuYıllığıDosyasıAçToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DSİSuYıllığıDosyasıAçToolStripMenuItem.Click
        Dim x As New yıllık()
        If Ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            x.tip1 = True
            tanım.yenile(Mid(Ofd.FileName, 1, Ofd.FileName.Length - Ofd.SafeFileName.Length))
            x.dosya = Ofd.FileName
            x.Show()
            x.tip1 = True
        End If
    End Sub
End Class
