' Reads the first fixed-length record of the file at source, lists each stored value against its
' index in centimetres, and plots the same values as a line graph, with the Loaded handler calling
' yenile once.
Imports Microsoft.Research.DynamicDataDisplay.DataSources
Imports Microsoft.Research.DynamicDataDisplay
Imports System.Windows.Media

Partial Public Class frmhqtablosu
    Public source As String
    Structure data
        Public x As Integer
        Public deger As Double
    End Structure
    Sub yenile()
        Dim rec As genel.hqtanim
        Dim liste As New List(Of data)
        If System.IO.File.Exists(source) Then
            ' Record length is 5758 bytes, and FileGet then reads record 1 into rec.
            FileOpen(1, source, OpenMode.Random, OpenAccess.Read, OpenShare.Default, 5758)
            rec.Initialize()
            FileGet(1, rec, 1)
            FileClose(1)
            For i As Integer = 0 To rec.deger.Length - 1
                liste.Add(New data With {.x = i, .deger = rec.deger(i)})
                lst.Items.Add(i & " cm  =  " & rec.deger(i) & " m^3/sn")
            Next
        End If
        ' When source does not exist the list stays empty, yet a graph is still added.
        Dim source1 As New EnumerableDataSource(Of data)(liste)
        Dim graph = plotter.AddLineGraph(source1, Color.FromArgb(255, 0, 204, 0), 1, "Seviye Debi Hq Dosyası ")
        source1.SetXMapping(Function(ci) ci.x)
        source1.SetYMapping(Function(ci) ci.deger)
    End Sub

    Private Sub frmhqtablosu_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        yenile()
    End Sub
End Class
