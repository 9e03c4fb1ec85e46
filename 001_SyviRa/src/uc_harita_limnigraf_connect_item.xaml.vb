''' <summary>
''' The map pin's content for a station, read from its panel lpanel each time the style or the
''' open state is set. Normal shows number, name and level; Mini the level; Yazi the name. Open
''' adds the panel's date and extra info.
''' </summary>
Public Class uc_harita_limnigraf_connect_item
    Public Enum StyleMode
        Normal
        Mini
        Yazi
    End Enum
    Public lpanel As uc_limnigrafinfo2
    Dim _stilmode As StyleMode = StyleMode.Yazi
    Dim _isopen As Boolean = False

    Public Property StilMode As StyleMode
        Get
            Return _stilmode
        End Get
        Set(ByVal value As StyleMode)
            _stilmode = value
            yenile()
        End Set
    End Property

    Public Property IsOpen As Boolean
        Get
            Return _isopen
        End Get
        Set(ByVal value As Boolean)
            _isopen = value
            yenile()
        End Set
    End Property

    Sub yenile()
        If _stilmode = StyleMode.Normal Then
            lblbaslik.Content = lpanel.lblistasyonno.Content & " " & lpanel.lblistasyonadi.Content & " " & lpanel.lblseviye.Content
        ElseIf _stilmode = StyleMode.Mini Then
            lblbaslik.Content = lpanel.lblseviye.Content
        Else
            lblbaslik.Content = lpanel.lblistasyonadi.Content
        End If
        lbltarihsaat.Content = lpanel.lbltarihsaat.Content
        lblekbilgi.Content = lpanel.lblekbilgi.Content
        If _isopen Then
            stackdetay.Visibility = Visibility.Visible
        Else
            stackdetay.Visibility = Visibility.Collapsed
        End If
    End Sub
End Class
