''' <summary>
''' The error list shown in a station panel's tooltip.
''' </summary>
Public Class uc_hatatooltip
End Class
