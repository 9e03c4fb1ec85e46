''' <summary>
''' The control that a station panel (uc_limnigrafinfo2) declares as uc_tiphata.
''' </summary>
Public Class uc_hatatooltip
End Class
