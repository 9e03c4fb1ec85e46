' A Label that acts as a clickable link, toggle or radio-style button, and shows highlight with a
' drop-shadow glow and a swapped foreground brush. On the first Loaded it records the original
' Foreground, which every un-highlight restores. Mouse enter always glows; mouse leave glows only
' while Checked. A left-button release flips Checked in CheckedButton and RadioButton modes. In
' CheckedButton mode a change first unchecks the other checked CheckedButton siblings in the same
' Panel.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Media

Public Class vLinkButton
    Inherits Label
    Public Enum LinkButtonType
        CheckedButton
        RadioButton
        Link
        LinkNoBrush
    End Enum
    Dim yuklendi As Boolean = False
    Public Property BlurColor As Color
    Public Property Mode As LinkButtonType

    Public Property _checked As Boolean

    Public Property Checked As Boolean
        Get
            Return _checked
        End Get
        Set(ByVal value As Boolean)
            ' Siblings are cleared before _checked changes, so their CheckedChanged events are
            ' raised before this button's own.
            If _checked <> value And Mode = LinkButtonType.CheckedButton Then
                buttonlarıyenile()
                _checked = value
                _refresh()
                RaiseEvent CheckedChanged(Me, _checked)

            End If
            ' RadioButton mode applies and raises the event even when the value is unchanged, and
            ' clears no siblings, so clicking a checked radio button unchecks it.
            If Mode = LinkButtonType.RadioButton Then
                _checked = value
                _refresh()
                RaiseEvent CheckedChanged(Me, _checked)

            End If
        End Set
    End Property

    Public Property MouseOnColor As Brush
    Public Event CheckedChanged(ByVal sender As Object, ByVal e As Boolean)


    Friend Sub _refresh()
        If Checked Then
            backgrounddegis(True)
        Else
            backgrounddegis(False)
        End If
    End Sub
    Friend Sub buttonlarıyenile()
        ' Only siblings in the same Panel are cleared; a button in a Border or Expander has none.
        Dim par = TryCast(Parent, Panel)
        If par Is Nothing Then Exit Sub
        For Each v As UIElement In par.Children
            If TypeOf v Is vLinkButton Then
                Dim vv = CType(v, vLinkButton)
                If Not Object.ReferenceEquals(vv, Me) Then
                    If vv.Checked And vv.Mode = LinkButtonType.CheckedButton Then
                        ' Assigning through the property re-enters the sibling's setter, which
                        ' scans this panel again and raises the sibling's CheckedChanged with
                        ' False.
                        vv.Checked = False
                    End If
                Else

                End If
            End If
        Next
    End Sub
    Private Sub vRadioLinkButton_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the element is re-added to a tree; the flag keeps
        ' normalforeground from capturing a highlight brush then.
        If yuklendi = False Then
            Cursor = Input.Cursors.Hand
            normalforeground = Foreground
            backgrounddegis(False)
            yuklendi = True
        End If
    End Sub
    Dim normalforeground As Brush
    ''' <summary>
    ''' A single effect instance is reused, so each glow path resets all of its properties before
    ''' assigning it.
    ''' </summary>
    Dim efect As New Effects.DropShadowEffect
    Private Sub vRadioLinkButton_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' Hover glows whether or not the button is checked; MouseLeave restores the look that
        ' matches Checked.
        backgrounddegis(True)
    End Sub

    ''' <summary>
    ''' The parameter parlak turns the glow on.
    ''' </summary>
    Sub backgrounddegis(ByVal parlak As Boolean)

        If parlak Then
            efect.BlurRadius = 7
            efect.ShadowDepth = 0
            efect.Direction = 0
            efect.Color = BlurColor
            efect.Opacity = 50
            Effect = efect
            Foreground = MouseOnColor
        Else
            ' In Link mode the glow stays on even when not highlighted, and only the foreground
            ' reverts.
            If Mode = LinkButtonType.Link Then
                efect.BlurRadius = 7
                efect.ShadowDepth = 0
                efect.Direction = 0
                efect.Color = BlurColor
                efect.Opacity = 50
                Effect = efect
                Foreground = normalforeground

            Else
                Effect = Nothing
                Foreground = normalforeground
            End If

        End If

    End Sub
    Private Sub vRadioLinkButton_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If Checked Then
            backgrounddegis(True)
        Else
            backgrounddegis(False)
        End If
    End Sub

    Private Sub vRadioLinkButton_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp

        If Mode = LinkButtonType.CheckedButton Then
            'üstteki tüm taleri kontrol edip kendisiler el dışında diğerlerini false yapacak.

            Checked = Not Checked
        ElseIf Mode = LinkButtonType.RadioButton Then
            Checked = Not Checked
        End If
    End Sub
End Class
