''' <summary>
''' A list of folders and files. A double click opens the item: PathOpen is raised for every item,
''' FileOpen as well for a file.
''' </summary>
Public Class UCListExplorerViewer
    Public Enum PathTypes
        Folder
        File
    End Enum

    Public Class PathType
        Public Path As String
        Public Type As PathTypes
        Public Sub New(ByVal _path As String, ByVal _type As PathTypes)
            Path = _path
            Type = _type
        End Sub
    End Class

    Public Event PathOpen(ByVal sender As Object, ByVal e As PathType)
    Public Event FileOpen(ByVal sender As Object, ByVal e As PathType)

    ''' <summary>
    ''' Shows each item by its last name part; the item itself rides in the row's Tag.
    ''' </summary>
    Public Sub Review(ByVal paths As List(Of PathType))
        lstitems.Items.Clear()
        For Each p As PathType In paths
            Dim itm As New ListBoxItem
            itm.Content = IO.Path.GetFileName(p.Path)
            itm.Tag = p
            lstitems.Items.Add(itm)
        Next
    End Sub

    Private Sub lstitems_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles lstitems.MouseDoubleClick
        Dim itm As ListBoxItem = lstitems.SelectedItem
        If itm Is Nothing Then Exit Sub
        Dim p As PathType = itm.Tag
        RaiseEvent PathOpen(Me, p)
        If p.Type = PathTypes.File Then
            RaiseEvent FileOpen(Me, p)
        End If
    End Sub
End Class
