''' <summary>
''' Reprezentuje jednu prílohu pre e-mail.
''' </summary>
Public Class EmailAttachment
    ''' <summary>
    ''' Cesta k súboru na disku
    ''' </summary>
    Public Property FilePath As String
End Class
