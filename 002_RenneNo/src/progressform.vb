''' <summary>
''' Form class whose Load handler does no work.
''' </summary>
Public Class progressform

    Private Sub progressform_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
