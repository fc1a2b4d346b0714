' Stands in for Microsoft.Office.Interop.Outlook (a COM interop assembly that cannot be had here).
' Written from the calls Kusto makes in src/EmailBuilderOutlook.vb; only those members exist.
' MailItem.Display shows a small window. Its "Odoslať" button raises Send and, unless cancelled,
' saves the mail as an .eml file in MailItem.OutboxFolder instead of sending it.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
    End Enum

    Public Interface Application
        Function CreateItem(ItemType As OlItemType) As Object
    End Interface

    ''' <summary>
    ''' Made by CreateObject("Outlook.Application"). Mono's CreateObject finds a public class with
    ''' this ProgId in the DLLs beside the program and calls its parameterless constructor.
    ''' </summary>
    <ComVisible(True), ProgId("Outlook.Application")>
    Public Class ApplicationClass
        Implements Application

        Public Function CreateItem(ItemType As OlItemType) As Object Implements Application.CreateItem
            ' In this stub any type but olMailItem throws NotSupportedException, unlike Outlook,
            ' whose CreateItem also makes appointments, contacts, tasks and the other item kinds.
            If ItemType <> OlItemType.olMailItem Then Throw New NotSupportedException("Náhrada Outlooku vytvára iba e-maily.")
            Return New MailItem()
        End Function
    End Class

    Public Class Attachments
        Friend ReadOnly Subory As New List(Of KeyValuePair(Of String, Byte()))

        ''' <summary>Reads the file at once, as Outlook copies a by-value attachment; a missing file throws.</summary>
        Public Sub Add(Source As String, Optional Type As OlAttachmentType = OlAttachmentType.olByValue)
            ' In this stub the Type argument is ignored and nothing is returned, unlike Outlook,
            ' whose Add returns the new Attachment object and also takes Position and DisplayName.
            Subory.Add(New KeyValuePair(Of String, Byte())(Path.GetFileName(Source), File.ReadAllBytes(Source)))
        End Sub
    End Class

    Public Class MailItem
        ''' <summary>Folder that Odoslať writes "yyyyMMdd-HHmmss-guid.eml" files to; created when needed.</summary>
        Public Shared Property OutboxFolder As String = Path.Combine(Path.GetTempPath(), "KustoOutbox")

        Public Property [To] As String
        Public Property CC As String
        Public Property BCC As String
        Public Property Subject As String
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        ''' <summary>
        ''' In this stub HTMLBody and Body are two separate stored strings, and setting HTMLBody
        ''' leaves BodyFormat as it was, unlike Outlook, where setting HTMLBody switches BodyFormat
        ''' to HTML and keeps Body in step with it.
        ''' </summary>
        Public Property HTMLBody As String
        Public Property Body As String
        Public ReadOnly Property Attachments As New Attachments()

        ''' <summary>Raised by Odoslať before the mail is saved; Cancel = True keeps the window open.</summary>
        Public Event Send(ByRef Cancel As Boolean)

        Private ReadOnly Property Html As Boolean
            Get
                Return BodyFormat = OlBodyFormat.olFormatHTML
            End Get
        End Property

        ''' <summary>Opens the window "OutlookMailItem"; its button "Odoslat" sends. Fields may be edited.</summary>
        Public Sub Display()
            Dim okno As New Form With {.Name = "OutlookMailItem", .Text = If(String.IsNullOrEmpty(Subject), "(bez predmetu)", Subject) & " – Správa", .Size = New Size(640, 480), .StartPosition = FormStartPosition.CenterScreen}
            Dim mriezka As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
            mriezka.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
            mriezka.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            Dim pole = Function(popis As String, text As String, viacRiadkov As Boolean) As TextBox
                           Dim box As New TextBox With {.Text = If(text, ""), .Dock = DockStyle.Fill, .Multiline = viacRiadkov, .ScrollBars = If(viacRiadkov, ScrollBars.Vertical, ScrollBars.None)}
                           mriezka.RowStyles.Add(If(viacRiadkov, New RowStyle(SizeType.Percent, 100), New RowStyle(SizeType.AutoSize)))
                           mriezka.Controls.Add(New Label With {.Text = popis, .AutoSize = True, .Anchor = If(viacRiadkov, AnchorStyles.Left Or AnchorStyles.Top, AnchorStyles.Left)}, 0, mriezka.RowStyles.Count - 1)
                           mriezka.Controls.Add(box, 1, mriezka.RowStyles.Count - 1)
                           Return box
                       End Function
            Dim komu = pole("Komu:", [To], False)
            Dim kopia = pole("Kópia:", CC, False)
            Dim skryta = pole("Skrytá kópia:", BCC, False)
            Dim predmet = pole("Predmet:", Subject, False)
            ' In this stub an HTML body is shown as raw markup in a plain text box, unlike
            ' Outlook's editor, which renders it.
            Dim telo = pole(If(Html, "Text (HTML):", "Text:"), If(Html, HTMLBody, Body), True)
            pole("Prílohy:", String.Join("; ", Attachments.Subory.Select(Function(p) p.Key)), False).ReadOnly = True
            Dim odoslat As New Button With {.Name = "Odoslat", .Text = "Odoslať", .AutoSize = True}
            Dim spodok As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoSize = True}
            spodok.Controls.Add(odoslat)
            spodok.Controls.Add(New Label With {.Text = "Náhrada Outlooku: správa sa uloží do " & OutboxFolder, .AutoSize = True, .Margin = New Padding(8, 8, 0, 0)})
            mriezka.RowStyles.Add(New RowStyle(SizeType.AutoSize))
            mriezka.Controls.Add(spodok, 0, mriezka.RowStyles.Count - 1)
            mriezka.SetColumnSpan(spodok, 2)
            okno.Controls.Add(mriezka)
            AddHandler odoslat.Click, Sub()
                                          [To] = komu.Text : CC = kopia.Text : BCC = skryta.Text : Subject = predmet.Text
                                          If Html Then HTMLBody = telo.Text Else Body = telo.Text
                                          Dim zrusit As Boolean
                                          RaiseEvent Send(zrusit)
                                          If zrusit Then Return
                                          Try
                                              UlozEml()
                                          Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                                              MessageBox.Show(okno, "Správu sa nepodarilo uložiť: " & ex.Message, "Odoslať", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                              Return
                                          End Try
                                          okno.Close()
                                      End Sub
            ' In this stub Display takes no Modal argument and always opens the window with Show,
            ' so it returns at once, unlike Outlook's Display, which shows the item modally when
            ' passed True.
            okno.Show()
        End Sub

        ''' <summary>Writes the mail as MIME multipart/mixed, UTF-8 body, base64 attachments; returns the path.</summary>
        Private Function UlozEml() As String
            Dim hranica = "----=_Kusto_" & Guid.NewGuid().ToString("N")
            Dim teraz = DateTimeOffset.Now
            Dim s As New StringBuilder()
            Dim hlavicka = Sub(meno As String, hodnota As String)
                               If Not String.IsNullOrWhiteSpace(hodnota) Then s.Append(meno).Append(": ").Append(hodnota.Trim()).Append(vbCrLf)
                           End Sub
            hlavicka("To", If([To], "").Replace(";", ","))
            hlavicka("Cc", If(CC, "").Replace(";", ","))
            hlavicka("Bcc", If(BCC, "").Replace(";", ","))
            hlavicka("Subject", Slovo(Subject))
            hlavicka("Date", teraz.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) & teraz.ToString("zzz", CultureInfo.InvariantCulture).Replace(":", ""))
            hlavicka("X-Mailer", "Kusto (Outlook stand-in)")
            hlavicka("MIME-Version", "1.0")
            hlavicka("Content-Type", "multipart/mixed; boundary=""" & hranica & """")
            Dim text = If(If(Html, HTMLBody, Body), "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
            ' 8bit keeps the text readable; lines over the 998-byte limit of SMTP force base64.
            Dim dlhe = text.Split({vbCrLf}, StringSplitOptions.None).Any(Function(r) Encoding.UTF8.GetByteCount(r) > 998)
            s.Append(vbCrLf).Append("--").Append(hranica).Append(vbCrLf)
            s.Append("Content-Type: text/").Append(If(Html, "html", "plain")).Append("; charset=utf-8").Append(vbCrLf)
            s.Append("Content-Transfer-Encoding: ").Append(If(dlhe, "base64", "8bit")).Append(vbCrLf).Append(vbCrLf)
            s.Append(If(dlhe, Convert.ToBase64String(Encoding.UTF8.GetBytes(text), Base64FormattingOptions.InsertLineBreaks), text)).Append(vbCrLf)
            For Each priloha In Attachments.Subory
                s.Append("--").Append(hranica).Append(vbCrLf)
                s.Append("Content-Type: application/octet-stream; ").Append(Parameter("name", priloha.Key)).Append(vbCrLf)
                s.Append("Content-Disposition: attachment; ").Append(Parameter("filename", priloha.Key)).Append(vbCrLf)
                s.Append("Content-Transfer-Encoding: base64").Append(vbCrLf).Append(vbCrLf)
                s.Append(Convert.ToBase64String(priloha.Value, Base64FormattingOptions.InsertLineBreaks)).Append(vbCrLf)
            Next
            s.Append("--").Append(hranica).Append("--").Append(vbCrLf)
            Directory.CreateDirectory(OutboxFolder)
            Dim cesta = Path.Combine(OutboxFolder, teraz.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) & "-" & Guid.NewGuid().ToString("N") & ".eml")
            File.WriteAllText(cesta, s.ToString(), New UTF8Encoding(False))
            Return cesta
        End Function

        Private Shared Function Ascii(text As String) As Boolean
            Return text.All(Function(c) AscW(c) >= 32 AndAlso AscW(c) < 127)
        End Function

        ''' <summary>RFC 2047 encoded words of at most 15 characters, for a non-ASCII header.</summary>
        Private Shared Function Slovo(text As String) As String
            If text Is Nothing OrElse Ascii(text) Then Return text
            Dim casti As New List(Of String)
            Dim i = 0
            While i < text.Length
                Dim n = Math.Min(15, text.Length - i)
                If n > 1 AndAlso Char.IsHighSurrogate(text(i + n - 1)) Then n -= 1
                casti.Add("=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(text.Substring(i, n))) & "?=")
                i += n
            End While
            Return String.Join(vbCrLf & " ", casti)
        End Function

        ''' <summary>A quoted MIME parameter, or RFC 2231 (name*=utf-8''...) for other text.</summary>
        Private Shared Function Parameter(meno As String, hodnota As String) As String
            If Ascii(hodnota) AndAlso hodnota.IndexOfAny({""""c, "\"c}) < 0 Then Return meno & "=""" & hodnota & """"
            Return meno & "*=utf-8''" & Uri.EscapeDataString(hodnota)
        End Function
    End Class

End Namespace
