Public Class yıllık
    Public tip1 As Boolean
    Public dosya As String

    ''' <summary>
    ''' Lists the water-year file at dosya, one row a day, under the station that tanım.yenile
    ''' loaded into istasyon. A slot no day was written to (aldigi not "In") shows its date alone.
    ''' </summary>
    Private Sub yıllık_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim n As Integer = FreeFile()
        Dim kayıt As sutanim = Nothing
        Dim birim As String = If(tip1, " (m)", " (cm)")
        Text = dosya
        With istasyon
            baslik.Text = "İstasyon No: " & .istn & "   İstasyon Adı: " & .ista & "   Suyun Adı: " & .suadi & vbCrLf & _
                "Bölge: " & .bolge & "   Havza: " & .Basin & "   Kot: " & .Elevation & " m   Yağış Alanı: " & .yagisalani & " km²" & vbCrLf & _
                "Açılış Tarihi: " & .acilistarihi & "   Koordinat: " & .kordinat
        End With
        maks.Text &= birim
        min.Text &= birim
        ort.Text &= birim
        FileOpen(n, dosya, OpenMode.Random)
        liste.BeginUpdate()
        Do Until EOF(n)
            FileGet(n, kayıt)
            If Mid(kayıt.aldigi, 1, 2) = "In" Then
                liste.Items.Add(New ListViewItem(New String() {Format(kayıt.dtar, "dd.MM.yyyy"), sev(kayıt.dmse), Format(kayıt.dmsa, "HH:mm"), sev(kayıt.dnse), Format(kayıt.dnsa, "HH:mm"), sev(kayıt.dose)}))
            Else
                liste.Items.Add(Format(kayıt.dtar, "dd.MM.yyyy"))
            End If
        Loop
        liste.EndUpdate()
        FileClose(n)
    End Sub

    ''' <summary>
    ''' Levels are stored in cm; tip1 (DSİ) shows them in metres with two decimals.
    ''' </summary>
    Private Function sev(ByVal cm As Single) As String
        If tip1 Then Return Format(cm / 100, "0.00")
        Return Format(cm, "0")
    End Function

    ''' <summary>
    ''' The heading and the table as text, in columns, for Dışa Aktar and Çıktı Al.
    ''' </summary>
    Public Function Metin() As String
        Dim s As String = baslik.Text & vbCrLf & vbCrLf
        For Each c As ColumnHeader In liste.Columns
            s &= c.Text.PadRight(14)
        Next
        For Each i As ListViewItem In liste.Items
            s &= vbCrLf
            For Each a As ListViewItem.ListViewSubItem In i.SubItems
                s &= a.Text.PadRight(14)
            Next
        Next
        Return s
    End Function
End Class
