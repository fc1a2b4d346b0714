''' <summary>
''' Trieda, ktorá sumarizuje potrebné údaje pre vytvorenie e-mailu.
''' </summary>
Public Class EmailData

    ''' <summary>
    ''' Emailová adresa príjemcu (To).
    ''' </summary>
    Public Property ToAddress As String

    ''' <summary>
    ''' Emailová adresa kópie (CC).
    ''' </summary>
    Public Property CcAddress As String

    ''' <summary>
    ''' Emailová adresa skrytej kópie (BCC).
    ''' </summary>
    Public Property BccAddress As String

    ''' <summary>
    ''' Predmet (Subject) e-mailu.
    ''' </summary>
    Public Property Subject As String

    ''' <summary>
    ''' Obsah tela e-mailu (HTML alebo Text)
    ''' </summary>
    Public Property BodyText As String

    ''' <summary>
    ''' Príznak, či sa BodyText má chápať ako HTML.
    ''' </summary>
    Public Property IsHtml As Boolean = False

    ''' <summary>
    ''' Zoznam príloh (každý objekt má cestu k súboru).
    ''' </summary>
    Public Property Attachments As List(Of EmailAttachment)

    ''' <summary>
    ''' Konštruktor inicializuje list príloh.
    ''' </summary>
    Public Sub New()
        ' CreateEmail iterates and clears this list without a null check. Setting Attachments to
        ' Nothing makes it throw, while an empty list simply produces a mail without attachments.
        Me.Attachments = New List(Of EmailAttachment)()
    End Sub
End Class
