Imports Microsoft.Research.DynamicDataDisplay.DataSources
Imports Microsoft.Research.DynamicDataDisplay

''' <summary>
''' The graph of a station's data file: the levels of the record file dosyakonum, the live readings
''' of AnlikDataDs, and the discharge of the record levels from the rating table hqdos when it can be
''' read.
''' </summary>
Partial Public Class frm_dsidatagrafik
    Public dosyakonum As String = ""
    Public hqdos As String = ""
    Public AnlikDataDs As String = ""
    Structure data
        Public x As Double
        Public deger As Double
    End Structure

    ''' <summary>
    ''' Reads the reading lines as frmXSLAktar does: date at 0, time at 11, level from 23. A live
    ''' line ("PC : date  time   Lim : date  time   level   ...") is read from the recorder's date
    ''' after "Lim : ", up to the end of its level. Max and Min lines, headers and lines that won't
    ''' parse are left out. x is the reading time as an OLE date.
    ''' </summary>
    Function oku(ByVal ds As String) As List(Of data)
        Dim liste As New List(Of data)
        If System.IO.File.Exists(ds) Then
            For Each satir As String In System.IO.File.ReadAllLines(ds)
                Try
                    If satir.IndexOf("Lim : ") <> -1 Then
                        satir = satir.Substring(satir.IndexOf("Lim : ") + 6)
                        satir = satir.Substring(0, 23) & satir.Substring(23).Split(" "c)(0)
                    End If
                    If satir.IndexOf("Max") = -1 And satir.IndexOf("Min") = -1 Then
                        liste.Add(New data With {.x = CDate(satir.Substring(0, 10) & satir.Substring(11, 11)).ToOADate, .deger = CDbl(satir.Substring(23))})
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
        Return liste
    End Function

    Sub cizgiekle(ByVal liste As List(Of data), ByVal renk As Color, ByVal ad As String)
        Dim source1 As New EnumerableDataSource(Of data)(liste)
        plotter.AddLineGraph(source1, renk, 1, ad)
        source1.SetXMapping(Function(ci) ci.x)
        source1.SetYMapping(Function(ci) ci.deger)
    End Sub

    Sub yenile()
        Me.Title = "Grafik - " & dosyakonum
        Dim kayit As List(Of data) = oku(dosyakonum)
        cizgiekle(kayit, Color.FromArgb(255, 0, 204, 0), "Seviye " & dosyakonum)
        cizgiekle(oku(AnlikDataDs), Color.FromArgb(255, 0, 0, 204), "Anlık Seviye " & AnlikDataDs)
        If System.IO.File.Exists(hqdos) Then
            Try
                ' The rating table is record 1 of 5758 bytes, indexed by the level in hundredths, as
                ' frmXSLAktar reads it; a level the table lacks gets discharge 0.
                Dim hqveri As New genel.hqtanim
                FileOpen(1, hqdos, OpenMode.Random, OpenAccess.Read, OpenShare.Default, 5758)
                hqveri.Initialize()
                FileGet(1, hqveri, 1)
                FileClose(1)
                Dim debiler As New List(Of data)
                For Each d As data In kayit
                    Dim debi As Double = 0
                    Try
                        debi = hqveri.deger(CInt(d.deger * 100))
                    Catch ex As Exception

                    End Try
                    debiler.Add(New data With {.x = d.x, .deger = debi})
                Next
                cizgiekle(debiler, Color.FromArgb(255, 204, 0, 0), "Debi m^3/sn " & hqdos)
            Catch ex As Exception
                FileClose(1)
            End Try
        End If
    End Sub

    Private Sub frm_dsidatagrafik_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub
End Class
