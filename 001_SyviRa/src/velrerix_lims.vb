''' <summary>
''' Maps limnigraph type names to integer codes: lstLimTur lists the names, and LimTurSorgula turns
''' a name back into its code by exact string match.
''' </summary>
Public Class velrerix_lims


    Public Shared ReadOnly lstLimTur() As String = {"m-2008-1-2 Limnigraf.",
        "m-2014-1 Limnigraf Basınçlı.",
        "m-2014-2 Limnigraf Basınçlı.",
        "m-2014-3 Limnigraf Baraj Basınçlı.",
        "m-2014-4 Limnigraf Şamandıralı.",
        "m-2014-4-rev1 Limnigraf Şamandıralı.",
        "m-2014-5 Limnigraf Ultrasonic.",
        "m-2015-1 Limnigraf Samandirali.",
        "m-2015-2 Limnigraf Ultrasonic.",
        "m-2017-1 Limnigraf Samandirali.",
        "Android Serisi"
        }
    ''' <summary>
    ''' The codes are not array positions: "Android Serisi" sits at index 10 of lstLimTur but
    ''' returns 7, and the models at indexes 7 to 9 return 8 to 10. An empty string, Nothing (which
    ''' Visual Basic compares equal to "") and any unmatched name all return 0, the same code as the
    ''' first type.
    ''' </summary>
    Public Shared Function LimTurSorgula(ByVal tur As String) As Integer
        If tur = "" Or tur = "m-2008-1-2 Limnigraf." Then
            Return 0
        ElseIf tur = "m-2014-1 Limnigraf Basınçlı." Then
            Return 1
        ElseIf tur = "m-2014-2 Limnigraf Basınçlı." Then
            Return 2
        ElseIf tur = "m-2014-3 Limnigraf Baraj Basınçlı." Then
            Return 3
        ElseIf tur = "m-2014-4 Limnigraf Şamandıralı." Then
            Return 4
        ElseIf tur = "m-2014-4-rev1 Limnigraf Şamandıralı." Then
            Return 5
        ElseIf tur = "m-2014-5 Limnigraf Ultrasonic." Then
            Return 6
        ElseIf tur = "Android Serisi" Then
            Return 7
        ElseIf tur = "m-2015-1 Limnigraf Samandirali." Then
            Return 8
        ElseIf tur = "m-2015-2 Limnigraf Ultrasonic." Then
            Return 9
        ElseIf tur = "m-2017-1 Limnigraf Samandirali." Then
            Return 10
        End If
        Return 0
    End Function


End Class
