Imports ClosedXML.Excel
Imports Xunit

' The Excel export of frmXSLAktar: its writing part, read back through the package the stand-in
' hands on to. Mono cannot load the WPF window, nor a nested type of it by name, so these are taken
' from the types of SyviRa that do load.
Public Class ExcelTests
    Private Shared Function Tur(ad As String) As Type
        Try
            Return GetType(genel).Assembly.GetTypes().First(Function(t) t.FullName = ad)
        Catch ex As Reflection.ReflectionTypeLoadException
            Return ex.Types.First(Function(t) t IsNot Nothing AndAlso t.FullName = ad)
        End Try
    End Function

    Private Shared Function Satir(tarih As Date, seviye As Double, debi As Double, turu As Integer) As Object
        Dim d As Object = Activator.CreateInstance(Tur("SyviRa.frmXSLAktar+datayapisi"))
        d.tarih = tarih
        d.seviye = seviye
        d.debi = debi
        d.turu = turu
        Return d
    End Function

    <Fact>
    Public Sub AktarimSatirlariXlsxDosyasinaYazar()
        Dim dosya = IO.Path.Combine(IO.Path.GetTempPath(), "syvira-aktarim-" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim ilk = Satir(New Date(2024, 3, 1, 10, 0, 0), 1.25, 3.5, 0)
        Dim datalar As Object = Activator.CreateInstance(GetType(List(Of )).MakeGenericType(ilk.GetType()))
        datalar.Add(ilk)
        datalar.Add(Satir(New Date(2024, 3, 1, 23, 0, 0), 1.3, 3.75, 3))
        datalar.Add(Satir(New Date(2024, 3, 1, 12, 0, 0), 1.4, 4.0, 2))
        ' Aktarım Türü 0 (Saatlik ve Gün Sonu) writes every row.
        Dim yaz = Function(aktarim As Integer)
                      Tur("SyviRa.frmXSLAktar+xlsyazici").GetMethod("yaz").Invoke(Nothing, {datalar, dosya, aktarim})
                      Return New XLWorkbook(dosya).Worksheet(1)
                  End Function
        Dim sayfa = yaz(0)
        Assert.Equal("Tarih", sayfa.Cell("A1").GetString())
        Assert.Equal("Saatlik", sayfa.Cell("D2").GetString())
        Assert.Equal(New Date(2024, 3, 1, 23, 0, 0), sayfa.Cell("A3").GetDateTime())
        Assert.Equal(1.3, sayfa.Cell("B3").GetDouble())
        Assert.Equal(3.75, sayfa.Cell("C3").GetDouble())
        Assert.Equal("Ortalama", sayfa.Cell("D3").GetString())
        Assert.Equal("Maksimum", sayfa.Cell("D4").GetString())
        ' 1 (Gün Sonu) leaves out the hourly rows, 2 (Yıllık) keeps the day's mean alone.
        sayfa = yaz(1)
        Assert.Equal({"Ortalama", "Maksimum", ""}, {sayfa.Cell("D2").GetString(), sayfa.Cell("D3").GetString(), sayfa.Cell("D4").GetString()})
        sayfa = yaz(2)
        Assert.Equal({"Ortalama", ""}, {sayfa.Cell("D2").GetString(), sayfa.Cell("D3").GetString()})
    End Sub
End Class
