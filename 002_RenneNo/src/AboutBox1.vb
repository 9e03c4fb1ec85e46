''' <summary>
''' An about dialog that fills its title and text from the assembly information when it loads; OK
''' closes it.
''' </summary>
Public Class AboutBox1

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With My.Application.Info
            Text = .Title & " Hakkında"
            ' Each field goes on its own line, with a blank line before the description.
            bilgi.Text = .ProductName & vbCrLf & "Sürüm " & .Version.ToString & vbCrLf & .Copyright & vbCrLf & .CompanyName & vbCrLf & vbCrLf & .Description
        End With
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Close()
    End Sub
End Class
