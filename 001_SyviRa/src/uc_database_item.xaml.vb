''' <summary>
''' One saved database connection in frm_sql_databaseler; the window fills every part.
''' </summary>
Public Class uc_database_item
End Class

Public Module uc_database_item_resim
    ''' <summary>
    ''' The "active database" picture: the blank placeholder shipped as a resource.
    ''' </summary>
    Public ReadOnly compAktifResimUri As New Uri("pack://application:,,,/Resources/bos.png")
End Module
