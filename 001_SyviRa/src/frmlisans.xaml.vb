Imports System.IO.Ports
Imports System.Windows.Threading
Imports MapControl = Microsoft.Maps.MapControl.WPF
Imports System.Math
Partial Public Class frmLisans
    Public Sub New()

        ' Bu çağrı, tasarımcı tarafından gereklidir.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Writes ShortCutPath\ShortCutName.lnk pointing at TargetName; any failure is caught and
    ''' ignored.
    ''' </summary>
    Private Function CreateShortCut(ByVal TargetName As String,
                                  ByVal ShortCutPath As String,
                                  ByVal ShortCutName As String) As Boolean
        Try

            ' Wshshell nesnesi oluşturuluyor
            Dim WShell As Object = CreateObject("WScript.Shell")
            ' Kısayola ait bilgiler bir değişkenin içine alınıyor
            Dim Shortcut As Object = WShell.CreateShortcut(ShortCutPath & "\" & ShortCutName & ".lnk")
            ' Kısayolun hedefi belirtiliyor
            Shortcut.TargetPath = TargetName
            ' Pencerenin boyutu belirleniyor
            Shortcut.WindowStyle = 1
            ' Kısayol kaydediliyor
            Shortcut.Save()
        Catch e As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the volume serial of the given drive, or of C: when none is given, and -1 when the
    ''' drive is not ready.
    ''' </summary>
    Function GetDriveSerialNumber(Optional ByVal DriveLetter As String = "") As Long
        Dim fso As Object = CreateObject("Scripting.FileSystemObject")
        Dim d As Object
        ' use drive C: if no drive letter is specified
        If DriveLetter <> "" Then
            d = fso.GetDrive(DriveLetter)
        Else
            d = fso.GetDrive(fso.GetDriveName("c:\"))
        End If
        ' return serial number to caller
        If d.IsReady Then
            ' Abs turns negative serials positive, so -1 can only mean a drive that is not ready.
            GetDriveSerialNumber = Math.Abs(d.SerialNumber)
        Else
            GetDriveSerialNumber = -1
        End If
        d = Nothing
        fso = Nothing
    End Function

    ''' <summary>
    ''' Wired through Loaded in the XAML, not Handles, so renaming it also requires changing the
    ''' XAML.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim temp As String = GetDriveSerialNumber
    End Sub

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub
End Class
