''' <summary>
''' Plain data holder grouping a name, a path and an image string.
''' </summary>
Public Class cExplorerItem
    Public Name As String
    Public Path As String
    Public Image As String
End Class
