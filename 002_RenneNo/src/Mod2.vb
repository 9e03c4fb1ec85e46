' Loads a station's settings into the shared istasyon record and lists files found under a folder
' in a list box. isttanimoku first blanks every field, then reads genel.tan from the folder chosen
' on the tanım form.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Module Mod2
    Dim dosya As String
    Sub isttanimoku()
        With istasyon
            .istn = ""
            .acilistarihi = ""
            .bolge = tanım.bolnoad.Text
            .ista = ""
            .istn = ""
            .istnot = ""
            .kordinat = ""
            .Elevation = 0
            .suadi = ""
            .yagisalani = 0
            .telefon = ""
            .telefondis = ""
            .ModemNumber = ""
            .Basin = ""
            .sifre = ""
        End With
        ' Errors are ignored, so a missing or short file leaves the fields that were not read at
        ' their reset values.
        On Error Resume Next
        dosya = tanım.dırk1.Path & "\" & "genel.tan"
        FileOpen(1, dosya, OpenMode.Input, OpenAccess.Read)
        ' Input reads delimited values in sequence, so this order must match the order the file
        ' was written in.
        Input(1, istasyon.istn)
        Input(1, istasyon.suadi)
        Input(1, istasyon.ista)
        Input(1, istasyon.bolge)
        Input(1, istasyon.acilistarihi)
        Input(1, istasyon.Elevation)
        Input(1, istasyon.yagisalani)
        Input(1, istasyon.kordinat)
        Input(1, istasyon.istnot)
        Input(1, istasyon.telefon)
        Input(1, istasyon.telefondis)
        Input(1, istasyon.ModemNumber)
        Input(1, istasyon.Basin)
        Input(1, istasyon.sifre)
        ' Both values are stored in hundredths, so a stored 12345 becomes 123.45.
        istasyon.Elevation = istasyon.Elevation / 100
        istasyon.yagisalani = istasyon.yagisalani / 100
        FileClose(1)
    End Sub
    Sub ScanFiles(ByVal konum As String, ByVal türü As String, ByVal listb As ListBox)
        Dim dosyaadı As String


        listb.Items.Clear()
        For Each dosyaadı In My.Computer.FileSystem.GetFiles(konum, FileIO.SearchOption.SearchAllSubDirectories, türü)
            ' Mid removes the folder prefix: with konum "C:\d", the file "C:\d\a\x.tan" is listed
            ' as "\a\x.tan".
            listb.Items.Add(Mid(dosyaadı, konum.Length + 1))
        Next

    End Sub


End Module
