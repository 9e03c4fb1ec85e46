' Stands in for Microsoft.VisualBasic.Compatibility.VB6.DirListBox (the VB6 compatibility library),
' with only the members RenneNo's tanım form uses: a list of the sub-folders of Path.
Namespace VB6
    Public Class DirListBox
        Inherits ListBox

        Private _path As String = CurDir()

        Public Event Change As EventHandler

        ''' <summary>
        ''' Setting re-reads the folder and raises Change. Nothing or "" means the current folder.
        ''' Kept without a trailing backslash, as VB6 does.
        ''' </summary>
        Public Property Path As String
            Get
                Return _path
            End Get
            Set(value As String)
                If value = "" Then value = CurDir()
                If value.Length > 1 Then value = value.TrimEnd("\"c, "/"c)
                Items.Clear()
                Dim ds = Directory.GetDirectories(value)
                Array.Sort(ds)
                For Each d In ds
                    Items.Add(IO.Path.GetFileName(d))
                Next
                _path = value
                RaiseEvent Change(Me, EventArgs.Empty)
            End Set
        End Property
    End Class
End Namespace
