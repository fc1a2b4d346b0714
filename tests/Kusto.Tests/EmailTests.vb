' Exercises EmailBuilderOutlook end to end against a message window and a file outbox. Each test
' instance points the shared MailItem.OutboxFolder at its own temp folder and writes a 100-byte
' attachment. That gives size checks a known figure. Tests build data with NovyEmail, pass it to
' CreateEmail, answer questions through ConfirmCallback, then send through Odosli and inspect the
' saved .eml text.
Imports Kusto
Imports Microsoft.Office.Interop.Outlook

Public Class EmailTests
    Implements IDisposable

    Private ReadOnly outbox As String = Path.Combine(Path.GetTempPath(), "kusto-outbox-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly priloha As String = Path.Combine(Path.GetTempPath(), "Ponuka " & Guid.NewGuid().ToString("N") & ".txt")

    Public Sub New()
        MailItem.OutboxFolder = outbox
        File.WriteAllText(priloha, New String("x"c, 100))
    End Sub

    ''' <summary>
    ''' Finds the message window by form name. It returns Nothing when none is open, which the tests
    ''' use to show that no email appeared or that sending closed it.
    ''' </summary>
    Private Shared Function OknoSpravy() As Form
        Return System.Windows.Forms.Application.OpenForms("OutlookMailItem")
    End Function

    ''' <summary>
    ''' Odošle zobrazený e-mail tlačidlom Odoslať a vráti text uloženej správy.
    ''' </summary>
    Private Function Odosli() As String
        CType(OknoSpravy().Controls.Find("Odoslat", True)(0), Button).PerformClick()
        ' Single throws unless exactly one .eml exists, so a test that sends twice must delete the
        ' first file before calling this again.
        Return File.ReadAllText(Directory.GetFiles(outbox, "*.eml").Single())
    End Function

    Private Function NovyEmail(ParamArray subory As String()) As EmailData
        Dim data = New EmailData With {.ToAddress = "jan@example.sk", .CcAddress = "eva@example.sk", .BccAddress = "archiv@example.sk", .Subject = "Zmluva Z-1", .BodyText = "Dobrý deň"}
        For Each subor In subory
            data.Attachments.Add(New EmailAttachment With {.FilePath = subor})
        Next
        Return data
    End Function

    <Fact>
    Public Sub CreateEmail_OtvoriEmailCezOutlookAOdoslanieHlasi()
        Dim otazky As New List(Of String)
        Dim odoslane = 0
        Dim builder = New EmailBuilderOutlook With {.ConfirmCallback = Function(text)
                                                                           otazky.Add(text)
                                                                           Return True
                                                                       End Function, .OnMailSent = Sub() odoslane += 1}
        ' With one attachment the builder asks exactly one question, and answering True lets the
        ' window open.
        builder.CreateEmail(NovyEmail(priloha))
        Assert.Single(otazky)
        Dim eml = Odosli()
        Assert.Equal(1, odoslane)
        Assert.Null(OknoSpravy())
        Assert.Contains("To: jan@example.sk", eml)
        Assert.Contains("Cc: eva@example.sk", eml)
        Assert.Contains("Bcc: archiv@example.sk", eml)
        Assert.Contains("text/plain", eml)
        Assert.Contains(Path.GetFileName(priloha), eml)

        ' Removing the first .eml keeps Odosli's Single lookup valid for the second send.
        File.Delete(Directory.GetFiles(outbox).Single())
        Dim html = NovyEmail()
        html.IsHtml = True
        html.BodyText = "<p>Dobrý deň</p>"
        builder.CreateEmail(html)
        Assert.Contains("text/html", Odosli())
    End Sub

    <Fact>
    Public Sub CreateEmail_ChybajuciSuborOdmietnuty_EmailNevznikne()
        Dim builder = New EmailBuilderOutlook With {.ConfirmCallback = Function(text) False}
        ' The second path does not exist. Declining the question about it must stop the whole
        ' email, not just drop that file.
        builder.CreateEmail(NovyEmail(priloha, priloha & ".chyba"))
        Assert.Null(OknoSpravy())
    End Sub

    <Fact>
    Public Sub CreateEmail_NadLimitOdmietnuty_EmailBezPriloh()
        Dim otazky As New List(Of String)
        ' A 10-byte limit against the 100-byte attachment forces the over-limit question.
        ' Answering False empties data.Attachments itself, yet the email is still shown and sent
        ' without the file.
        Dim builder = New EmailBuilderOutlook With {.MaxTotalSizeBytes = 10, .ConfirmCallback = Function(text)
                                                                                                   otazky.Add(text)
                                                                                                   Return False
                                                                                               End Function}
        Dim data = NovyEmail(priloha)
        builder.CreateEmail(data)
        Assert.Contains("čo je viac ako limit", otazky.Single())
        Assert.Empty(data.Attachments)
        Assert.DoesNotContain(Path.GetFileName(priloha), Odosli())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes a window a test left open, so the next test's OknoSpravy lookup starts empty.
        OknoSpravy()?.Dispose()
    End Sub
End Class
