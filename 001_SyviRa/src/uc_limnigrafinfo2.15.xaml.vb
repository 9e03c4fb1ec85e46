Partial Public Class uc_limnigrafinfo2
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Handlers get only the sender and a Boolean; no EventArgs object carries extra state.
    ''' </summary>
    Public Delegate Sub DurumEventHandler(ByVal sender As Object, ByVal bl As Boolean)

    Public Enum TimerDurumlari
        YenidenDenemeBaslat
        YenidenDenemeDurdur
        LimYenilemeBaslat
        LimYenilemeDurdur
        LimDurdur
    End Enum

    Public Delegate Sub TimerDurumlariDegistiEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    Public Delegate Sub clickevent(ByVal sender As Object, ByVal no As Integer)

End Class
