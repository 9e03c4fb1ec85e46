' Stands in for Microsoft.VisualBasic.Compatibility.VB6.FileListBox (the VB6 compatibility library),
' with only the members RenneNo's tanım form uses: the files of Path whose names fit Pattern.
Option Compare Text
Namespace VB6
    Public Class FileListBox
        Inherits ListBox

        Private _path As String = CurDir()
        Private _pattern As String = "*.*"

        Public Property Path As String
            Get
                Return _path
            End Get
            Set(value As String)
                _path = value
                Refresh()
            End Set
        End Property

        ''' <summary>
        ''' One or more patterns split by ";", e.g. "*.txt;*.xml"; matched without regard to case, as
        ''' on Windows.
        ''' </summary>
        Public Property Pattern As String
            Get
                Return _pattern
            End Get
            Set(value As String)
                _pattern = value
                Refresh()
            End Set
        End Property

        ''' <summary>
        ''' The selected file's name, without the folder.
        ''' </summary>
        Public ReadOnly Property FileName As String
            Get
                Return Text
            End Get
        End Property

        ''' <summary>
        ''' Re-reads the folder.
        ''' </summary>
        Public Overrides Sub Refresh()
            Items.Clear()
            Dim fs = Directory.GetFiles(_path)
            Array.Sort(fs)
            For Each f In fs
                Dim ad = IO.Path.GetFileName(f)
                For Each p In _pattern.Split(";"c)
                    If ad Like p Then Items.Add(ad) : Exit For
                Next
            Next
            MyBase.Refresh()
        End Sub
    End Class
End Namespace
