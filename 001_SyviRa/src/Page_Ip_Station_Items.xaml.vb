' Keeps one uc_limnigrafinfo2 panel for each entry in itms, matched by ip, and shows the panels
' either as a list in gridlst or as pushpins with attached map items on mymap. yenile brings
' lstdic in line with itms: it updates panels that match, creates new panels (each paired with a
' map item), and drops stale ones. YerleriYenile applies filtertext, sorts the visible numbered
' stations, rebuilds the grid and counters and, in map mode, the pins. It runs after a filter
' change, a switch into map mode, a panel Durum event carrying True, and a change of zoom band.
Imports Microsoft.Maps.MapControl.WPF
Public Class Page_Ip_Station_Items
    ''' <summary>
    ''' Panels in creation order. YerleriYenile stores indexes into this list inside its sort keys
    ''' and reads them back in the same call, so the list must not change while that call runs.
    ''' </summary>
    Dim lstdic As New List(Of uc_limnigrafinfo2)
    Private _ismode As mode = mode.Standart
    ''' <summary>
    ''' Setting this swaps which of haritagrid and istasyongrid is visible. Only map mode also
    ''' rebuilds the pins, so assigning the current value again reapplies the view.
    ''' </summary>
    Public Property isMode As mode
        Get
            Return _ismode
        End Get
        Set(ByVal value As mode)
            _ismode = value
            If _ismode = mode.Map Then
                haritagrid.Visibility = Windows.Visibility.Visible
                istasyongrid.Visibility = Windows.Visibility.Collapsed
                YerleriYenile()
            ElseIf _ismode = mode.Standart Then
                istasyongrid.Visibility = Windows.Visibility.Visible
                haritagrid.Visibility = Windows.Visibility.Collapsed
            End If
        End Set
    End Property
    Dim filtertext As String = ""
    ''' <summary>
    ''' An empty string clears the filter. A leading "&lt;" or "&gt;" followed by a number compares
    ''' against each station's level; any other text is matched case-insensitively as a substring.
    ''' </summary>
    Public Sub SetFilter(Optional ByVal str As String = "")
        filtertext = str
        YerleriYenile()
    End Sub
    Public Event NextPageUpdate(ByVal sender As Object, ByVal e As System.EventArgs)


    Enum mode
        Standart
        Map
    End Enum
    Public Sub yenile()
        ' With "0", itms is reloaded from Ip_Data_Oku on each call. With "1", itms is left as it
        ' was set on this page. With any other value, neither branch runs.
        If My.Settings.yazilimbaslangici = "0" Then
            itms = Ip_Data_Oku()
            VLinkButton2.Visibility = Windows.Visibility.Hidden
        ElseIf My.Settings.yazilimbaslangici = "1" Then
            VLinkButton2.Visibility = Windows.Visibility.Visible
        End If
        If itms Is Nothing Then Exit Sub
        ' Matching is by ip alone. Every panel sharing that ip gets the update, and a new panel is
        ' made only when none matched.
        For i = 0 To itms.Count - 1
            Dim bulundu As Boolean = False
            For j = 0 To lstdic.Count - 1
                If lstdic(j).ipdata.ip = itms(i).ip Then
                    lstdic(j).ipdataguncelle(itms(i))
                    bulundu = True
                End If
            Next
            If bulundu = False Then
                ' The panel and its map item hold references to each other, so a pushpin's Tag can
                ' reach the map item and the panel can reach its HaritaItem.
                Dim l_data As New uc_limnigrafinfo2(itms(i))
                Dim l_harita_item As New uc_harita_limnigraf_connect_item()
                l_data.HaritaItem = l_harita_item
                l_harita_item.lpanel = l_data
                lstdic.Add(l_data)
                AddHandler l_data.Durum, AddressOf Limdurumguncelledi
                l_data.yenile()

            End If

        Next
' RemoveAt shifts the later indexes, while the For bound was fixed when the loop started. So after
' each removal the scan restarts from the top instead of going on.
EskiPanelAra:
        For i = 0 To lstdic.Count - 1
            Dim bulundu As Boolean = False
            For j = 0 To itms.Count - 1
                If lstdic(i).ipdata.ip = itms(j).ip Then
                    bulundu = True
                End If
            Next
            If bulundu = False Then
                ' Stops the panel's timer, detaches the handler and takes it out of the grid
                ' before dropping it, so a removed panel no longer triggers rebuilds or shows.
                lstdic(i).baglantitimergorevi(uc_limnigrafinfo2.TimerDurumlari.LimDurdur)
                RemoveHandler lstdic(i).Durum, AddressOf Limdurumguncelledi
                gridlst.Children.Remove(lstdic(i))
                lstdic.RemoveAt(i)
                GoTo EskiPanelAra
            End If
        Next
        ' Reapplies the current mode. In map mode this rebuilds the pins for the new panel set; in
        ' list mode it does not re-run the filter.
        isMode = isMode
        For i = 0 To lstdic.Count - 1

            ' Panels with no Parent are new, or were left out of the last rebuild; they are
            ' appended at the end of the grid.
            If lstdic(i).Parent Is Nothing Then
                gridlst.Children.Add(lstdic(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only a True Durum value causes a full rebuild; False is ignored.
    ''' </summary>
    Private Sub Limdurumguncelledi(ByVal s As Object, ByVal e As Boolean)
        If e Then
            YerleriYenile()
        End If
    End Sub
    ''' <summary>
    ''' Stays Nothing until it is loaded or assigned; yenile returns early while it is Nothing,
    ''' leaving lstdic untouched.
    ''' </summary>
    Public itms As List(Of Ip_Data_Type) = Nothing

    Private Sub PinMouseGirdi(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        If sender Is Nothing Then
            Exit Sub
        Else
            Try

                ' Tag is read late-bound; pins get the map item as their Tag when YerleriYenile
                ' creates them. Removing and re-adding the item makes it the layer's last child,
                ' drawn above its siblings, and it shows in the Normal style while hovered.
                Dim hcontrol As uc_harita_limnigraf_connect_item = CType(sender.Tag, uc_harita_limnigraf_connect_item)
                melayer.Children.Remove(hcontrol)
                hcontrol.StilMode = uc_harita_limnigraf_connect_item.StyleMode.Normal
                melayer.Children.Add(hcontrol)
            Catch ex As Exception

            End Try

        End If
    End Sub
    Private Sub PinMouseCikti(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            Try

                Dim hcontrol As uc_harita_limnigraf_connect_item = CType(sender.Tag, uc_harita_limnigraf_connect_item)
                ' On leave, the item goes back to the style chosen for the current zoom band.
                hcontrol.StilMode = haritamodu
            Catch ex As Exception

            End Try

        End If
    End Sub
    Private Sub PinMouseTiklandi(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If sender Is Nothing Then
            Exit Sub
        Else
            Try

                Dim hcontrol As uc_harita_limnigraf_connect_item = CType(sender.Tag, uc_harita_limnigraf_connect_item)
                ' A click toggles the item's popup; a right-click on the map closes them all.
                hcontrol.IsOpen = Not hcontrol.IsOpen
            Catch ex As Exception

            End Try

        End If
    End Sub
    ''' <summary>
    ''' A single layer that is reused: each map rebuild empties it and adds it back to mymap after
    ''' the pins.
    ''' </summary>
    Dim melayer As New MapLayer
    ''' <summary>
    ''' Each pass removes index 0 and jumps back, so the loop ends when lstdic is empty and the For
    ''' body is no longer entered. Each panel's timer is stopped and its handler detached before
    ''' NextPageUpdate is raised with no event args.
    ''' </summary>
    Private Sub VLinkButton2_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton2.MouseLeftButtonUp
SiradakiPaneliKaldir:
        gridlst.Children.Clear()
        For j = 0 To lstdic.Count - 1
            lstdic(j).baglantitimergorevi(uc_limnigrafinfo2.TimerDurumlari.LimDurdur)
            RemoveHandler lstdic(j).Durum, AddressOf Limdurumguncelledi
            lstdic.RemoveAt(j)
            GoTo SiradakiPaneliKaldir
        Next

        RaiseEvent NextPageUpdate(Me, Nothing)
    End Sub
    Dim totalbaglanti As Integer = 0
    Dim nottotalbaglanti As Integer = 0
    Private Sub VLinkButton3_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles VLinkButton3.MouseLeftButtonUp
        ' The dialog is modal; once it closes, yenile re-syncs the panels with the possibly edited
        ' list.
        My.Windows.frm_iplist.ShowDialog()
        yenile()
    End Sub

    Private Sub mymap_MouseRightButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles mymap.MouseRightButtonUp
        For Each child As Control In melayer.Children
            Dim l_lay As uc_harita_limnigraf_connect_item
            If TypeOf (child) Is uc_harita_limnigraf_connect_item Then
                l_lay = child
                l_lay.IsOpen = False
            End If

        Next
    End Sub
    ''' <summary>
    ''' SyncLock keeps two threads from rebuilding at the same time; a nested call on the same
    ''' thread, such as one made through isMode, is allowed in.
    ''' </summary>
    Dim synobj As New Object
    Sub YerleriYenile()
        SyncLock synobj
            Dim listesirali As New List(Of String)
            For j = 0 To lstdic.Count - 1
                Dim litem As uc_limnigrafinfo2 = lstdic(j)
                ' Panels with no station number are filtered on their two info labels only. They
                ' never enter listesirali, so they are not counted and end up after the sorted
                ' panels.
                If litem.lblistasyonno.Content = Nothing Then
                    Try
                        If Not String.IsNullOrEmpty(filtertext) Then
                            Dim txt As String = litem.lblekbilgi.Content & " " & litem.lblislembilgi.Content
                            If txt.ToLowerInvariant.IndexOf(filtertext.ToLowerInvariant) <> -1 Then
                                litem.Visibility = Windows.Visibility.Visible
                            Else
                                litem.Visibility = Windows.Visibility.Collapsed
                            End If
                        Else
                            litem.Visibility = Windows.Visibility.Visible
                        End If
                    Catch ex As Exception

                    End Try
                ElseIf litem.lblistasyonno.Content = "" Then
                    Try
                        If Not String.IsNullOrEmpty(filtertext) Then
                            Dim txt As String = litem.lblekbilgi.Content & " " & litem.lblislembilgi.Content
                            If txt.ToLowerInvariant.IndexOf(filtertext.ToLowerInvariant) <> -1 Then
                                litem.Visibility = Windows.Visibility.Visible
                            Else
                                litem.Visibility = Windows.Visibility.Collapsed
                            End If
                        Else
                            litem.Visibility = Windows.Visibility.Visible
                        End If
                    Catch ex As Exception

                    End Try
                Else

                    Try
                        If Not String.IsNullOrEmpty(filtertext) Then
                            Dim kriter As Integer = -1
                            ' A leading "<" sets kriter 0 and a leading ">" sets 1. For example,
                            ' ">2.5" shows a panel whose level reads "3.1", since 2.5 < 3.1, and
                            ' hides one reading "2". Both numbers go through CDbl with the current
                            ' culture.
                            If CStr(filtertext.Chars(0)) = "<" Then
                                kriter = 0
                            End If
                            If CStr(filtertext.Chars(0)) = ">" Then
                                kriter = 1
                            End If
                            If kriter = 1 Then
                                Dim geganalarm As Double = CDbl(filtertext.Substring(1))
                                Dim gegseviye As Double = CDbl(litem.lblseviye.Content)
                                If geganalarm < gegseviye Then
                                    litem.Visibility = Windows.Visibility.Visible
                                    listesirali.Add(litem.lblistasyonno.Content & " |" & j)
                                Else
                                    litem.Visibility = Windows.Visibility.Collapsed
                                End If
                            End If
                            If kriter = 0 Then
                                Dim geganalarm As Double = CDbl(filtertext.Substring(1))
                                Dim gegseviye As Double = CDbl(litem.lblseviye.Content)
                                If geganalarm > gegseviye Then
                                    litem.Visibility = Windows.Visibility.Visible
                                    listesirali.Add(litem.lblistasyonno.Content & " |" & j)
                                Else
                                    litem.Visibility = Windows.Visibility.Collapsed
                                End If
                            End If
                            If kriter = -1 Then
                                ' Without a comparison prefix, the search covers the number, name,
                                ' level and extra-info labels.
                                Dim txt As String = litem.lblistasyonno.Content & " " & litem.lblistasyonadi.Content & " " & litem.lblseviye.Content & " " & litem.lblekbilgi.Content & " "
                                If txt.ToLowerInvariant.IndexOf(filtertext.ToLowerInvariant) <> -1 Then
                                    litem.Visibility = Windows.Visibility.Visible
                                    listesirali.Add(litem.lblistasyonno.Content & " |" & j)
                                Else
                                    litem.Visibility = Windows.Visibility.Collapsed
                                End If
                            End If
                        Else
                            litem.Visibility = Windows.Visibility.Visible
                            listesirali.Add(litem.lblistasyonno.Content & " |" & j)
                        End If
                    Catch ex As Exception
                        ' If parsing fails, for example on a non-numeric level or on ">" alone,
                        ' the panel is shown and listed rather than hidden.
                        litem.Visibility = Windows.Visibility.Visible
                        listesirali.Add(litem.lblistasyonno.Content & " |" & j)
                    End Try
                End If
            Next

            'Sıralı listeyi yerpleştirelim
            listesirali.Sort()
            ' Keys have the form "number |index" and are sorted as strings, not numbers. For
            ' example, "12 |0" sorts before "3 |1", so lstdic(0) is inserted first. The text after
            ' "|" is parsed back into the index in lstdic.
            gridlst.Children.Clear()
            For j = 0 To listesirali.Count - 1
                Dim str As String = listesirali(j)
                Dim sirano As Integer = CType(str.Split("|"c)(1), Integer)

                Dim itm As uc_limnigrafinfo2 = lstdic(sirano)

                gridlst.Children.Insert(j, itm)
            Next


            ' Hidden and unnumbered panels are appended after the sorted ones, in lstdic order, so
            ' every panel stays in the grid.
            For j = 0 To lstdic.Count - 1
                Dim litem As uc_limnigrafinfo2 = lstdic(j)
                If litem.Parent Is Nothing Then
                    gridlst.Children.Add(litem)
                End If
            Next

            ' The first label gets the number of listed stations, and the second gets all
            ' remaining panels.
            lbltotalnotconnect.Content = listesirali.Count
            lblbaglantikurulamayan.Content = lstdic.Count - listesirali.Count
            If isMode = mode.Map Then

                ' The map is rebuilt from scratch each time. The old pins are discarded with their
                ' handlers, and only visible panels with both coordinates set get a new pin.
                mymap.Children.Clear()
                melayer.Children.Clear()
                GC.Collect()
                For j = 0 To lstdic.Count - 1
                    Dim litem As uc_limnigrafinfo2 = lstdic(j)
                    If litem.Visibility = Windows.Visibility.Visible Then
                        If Not String.IsNullOrEmpty(litem.ipdata.Enlem) And Not String.IsNullOrEmpty(litem.ipdata.Boylam) Then
                            Dim pinlocation As New Pushpin

                            Try
                                If litem.isFirstConnected Then
                                    ' The pin style depends on isFirstConnected; if looking up the
                                    ' style resource throws, the pin keeps its default style.
                                    pinlocation.Style = TryCast(Resources("PushpinStyleNehir"), Style)
                                Else
                                    pinlocation.Style = TryCast(Resources("PushpinStyleNehirRed"), Style)
                                End If


                            Catch ex As Exception

                            End Try
                            pinlocation.Tag = litem.HaritaItem
                            ' Enlem and Boylam are passed to Location as latitude and longitude
                            ' after CDbl.
                            pinlocation.Location = New Microsoft.Maps.MapControl.WPF.Location(CDbl(litem.ipdata.Enlem), CDbl(litem.ipdata.Boylam))
                            mymap.Children.Add(pinlocation)

                            AddHandler pinlocation.MouseEnter, AddressOf PinMouseGirdi
                            AddHandler pinlocation.MouseLeave, AddressOf PinMouseCikti
                            AddHandler pinlocation.MouseLeftButtonDown, AddressOf PinMouseTiklandi
                            litem.HaritaItem.StilMode = haritamodu
                            ' The map item sits at the pin's location in melayer. Because melayer
                            ' is added to mymap after all the pins, the items are drawn above
                            ' them.
                            melayer.AddChild(litem.HaritaItem, pinlocation.Location)

                        End If
                    End If
                Next

                mymap.Children.Add(melayer)


            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Starts as Yazi, and ViewChangeOnFrame updates it as the zoom changes.
    ''' </summary>
    Private haritamodu As uc_harita_limnigraf_connect_item.StyleMode = uc_harita_limnigraf_connect_item.StyleMode.Yazi
    ''' <summary>
    ''' This runs on every frame of a view change, so YerleriYenile is called only when the zoom
    ''' crosses a band. Above 14 gives Normal, 9 through 14 gives Mini, and below 9 gives Yazi; for
    ''' example, a zoom of 10.5 gives Mini.
    ''' </summary>
    Private Sub mymap_ViewChangeOnFrame(ByVal sender As System.Object, ByVal e As Microsoft.Maps.MapControl.WPF.MapEventArgs) Handles mymap.ViewChangeOnFrame
        If mymap.ZoomLevel > 14 Then
            If haritamodu <> uc_harita_limnigraf_connect_item.StyleMode.Normal Then
                haritamodu = uc_harita_limnigraf_connect_item.StyleMode.Normal
                YerleriYenile()
            End If
        ElseIf mymap.ZoomLevel >= 9 And mymap.ZoomLevel <= 14 Then
            If haritamodu <> uc_harita_limnigraf_connect_item.StyleMode.Mini Then
                haritamodu = uc_harita_limnigraf_connect_item.StyleMode.Mini
                YerleriYenile()
            End If
        Else
            If haritamodu <> uc_harita_limnigraf_connect_item.StyleMode.Yazi Then
                haritamodu = uc_harita_limnigraf_connect_item.StyleMode.Yazi
                YerleriYenile()
            End If
        End If
    End Sub

    Private Sub mymap_ViewChangeStart(ByVal sender As System.Object, ByVal e As Microsoft.Maps.MapControl.WPF.MapEventArgs) Handles mymap.ViewChangeStart
    End Sub
End Class
