''' <summary>
''' Prihlásený používateľ programu.
''' </summary>
Public Class C_LoginUser
    Public Property KodUser As Integer
    Public Property Meno As String
End Class
