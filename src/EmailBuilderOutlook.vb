Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook
''' <summary>
''' Trieda slúžiaca na otvorenie emailu v MS Outlooku
''' </summary>
Public Class EmailBuilderOutlook

    ''' <summary>
    ''' Maximálny dovolený súčet veľkostí príloh v bajtoch
    ''' </summary>
    Public Property MaxTotalSizeBytes As Long = 20 * 1024 * 1024  ' 20 MB

    ''' <summary>
    ''' Či zobrazovať prvé upozornenie pred pridaním príloh (Ask if you want to attach all selected files?).
    ''' </summary>
    Public Property AskBeforeAttach As Boolean = True

    ''' <summary>
    ''' Či zobrazovať dialóg, ak je súčet veľkostí nad limitom.
    ''' </summary>
    Public Property AskForLargeFiles As Boolean = True

    ''' <summary>
    ''' Funkcia, ktorá vráti Boolean: 
    ''' – True, ak používateľ klikol "Áno", 
    ''' – False, ak "Nie". 
    ''' </summary>
    Public Property ConfirmCallback As Func(Of String, Boolean) = Function(msg As String) As Boolean
                                                                      ' The default shows a modal dialog. Replace it to
                                                                      ' run without UI or in tests.
                                                                      Dim result = MessageBox.Show(msg, "Otázka", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                                                      Return (result = DialogResult.Yes)
                                                                  End Function

    ''' <summary>
    ''' Metoda, ktorú voláme, ak chceme iba "upozorniť" používateľa (nemá vracať výsledok).
    ''' </summary>
    Public Property WarningCallback As System.Action(Of String) = Sub(msg As String)
                                                                      MessageBox.Show(msg, "Upozornenie", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                                  End Sub

    ''' <summary>
    ''' Vyvolá sa automaticky po odoslaní mailu.
    ''' </summary>
    Public Property OnMailSent As System.Action


#Region "Create email"

    ''' <summary>
    ''' WithEvents hooks the Send event. Each CreateEmail call replaces this field, so only the most
    ''' recently opened mail raises OnMailSent.
    ''' </summary>
    Private WithEvents _currentMail As MailItem

    ''' <summary>
    ''' Metóda vytvorí nový e-mail v Outlooku a otvorí ho.
    ''' </summary>
    ''' <param name="data">Objekt EmailData s potrebnými údajmi</param>
    Public Sub CreateEmail(data As EmailData)
        If (data Is Nothing) Then
            Throw New ArgumentNullException("data")
        End If

        ' Only existing files count towards the size, so missing ones never push the total over
        ' MaxTotalSizeBytes.
        Dim totalSize As Long = 0
        Dim missingFiles As New List(Of String)()

        '--- 1. Preskúmame, aké súbory reálne existujú a či bude treba upozorniť na neexistujúce
        For Each att In data.Attachments
            If File.Exists(att.FilePath) Then
                Dim fi As New FileInfo(att.FilePath)
                totalSize += fi.Length
            Else
                ' Missing paths stay in data.Attachments. The attach loop skips them by checking
                ' File.Exists again.
                missingFiles.Add(att.FilePath)
            End If
        Next att

        ' ak niektorý súbor neexistuje
        If (missingFiles.Count > 0) Then
            Dim msg As String = "Nasledujúce súbory neexistujú:" & vbCrLf &
                                String.Join(vbCrLf, missingFiles.ToArray()) & vbCrLf & vbCrLf &
                                "Pokračovať bez nich?"

            ' Declining here aborts completely, and no mail is created.
            If ConfirmCallback.Invoke(msg) = False Then
                Return
            End If
        End If

        Dim totalSizeMB As Double = 0
        If (totalSize > 0) Then
            ' VB "/" gives a Double. For example, 15,728,640 bytes gives 15 MB, and 1,000,000
            ' bytes gives 0.95 MB.
            totalSizeMB = Math.Round((totalSize / 1024 / 1024), 2)
        End If

        '--- 2. Ak je totalSize > MaxTotalSizeBytes a zároveň AskForLargeFiles, pýtame sa
        If (totalSize > MaxTotalSizeBytes) AndAlso AskForLargeFiles Then
            ' The limit test is strictly greater, so a total exactly at the limit gets the
            ' ordinary prompt. If AskForLargeFiles is False, an oversize total also falls to that
            ' prompt.
            Dim msg As String = $"Prílohy majú spolu {totalSizeMB} MB, čo je viac ako limit ({Math.Round(MaxTotalSizeBytes / 1024 / 1024, 2)} MB).{vbCrLf}Chceš ich aj tak pridať?"

            ' Ak užívateľ odmietne, vyprázdnime prílohy
            If ConfirmCallback.Invoke(msg) = False Then
                ' This clears the caller's own EmailData list. The mail still opens, just without
                ' attachments.
                data.Attachments.Clear()

            End If
            ' V opačnom prípade – ak AskForLargeFiles = False, automaticky ich necháme. 
        Else
            ' --- 3. ak AskBeforeAttach=True a list prioj nie je prázdny, zobraz prvý dialóg
            If (AskBeforeAttach) AndAlso (data.Attachments.Count > 0) Then
                Dim msg As String = $"Celková veľkosť príloh: {totalSizeMB} MB.{vbCrLf}Chceš priložiť všetky označené súbory?"
                ' Ak NIE, vyprázdni list príloh
                If ConfirmCallback.Invoke(msg) = False Then
                    data.Attachments.Clear()
                End If
            End If
        End If
        '--------------------------------------------------------------------------------
        Dim outlookApp As Application = Nothing
        Try
            ' Skúsime získať bežiacu inštanciu Outlooku
            outlookApp = Marshal.GetActiveObject("Outlook.Application")
        Catch ex As System.Exception
            ' Ak Outlook nebeží, vytvoríme novú inštanciu
            outlookApp = CreateObject("Outlook.Application")
        End Try

        ' Vytvoríme e-mailovú správu
        _currentMail = CType(outlookApp.CreateItem(OlItemType.olMailItem), MailItem)
        With _currentMail
            ' Nastavíme adresy príjemcov
            .To = data.ToAddress
            .CC = data.CcAddress
            .BCC = data.BccAddress

            ' Nastavíme predmet a telo správy
            .Subject = data.Subject
            If (data.IsHtml) Then
                .BodyFormat = OlBodyFormat.olFormatHTML
                ' HTMLBody is set only after switching BodyFormat to HTML. Otherwise the plain
                ' Body is used.
                .HTMLBody = data.BodyText
            Else
                .Body = data.BodyText
            End If
        End With
        ' Pridáme prílohy, ak existujú
        For Each att In data.Attachments
            ' Files are checked again because a file can vanish after the first scan, and missing
            ' paths were never removed.
            If (File.Exists(att.FilePath)) Then
                _currentMail.Attachments.Add(att.FilePath, OlAttachmentType.olByValue)
            End If
        Next att
        ' Zobrazenie e-mailu (na nastaviť MailItem.Send() tak, aby sa odoslalo automaticky)
        _currentMail.Display()
    End Sub

    ''' <summary>
    ''' This runs when the user sends from the displayed window. Cancel is left unchanged, so
    ''' sending proceeds, and a Nothing OnMailSent is skipped.
    ''' </summary>
    Private Sub _currentMail_Send(ByRef Cancel As Boolean) Handles _currentMail.[Send]
        OnMailSent?.Invoke()
    End Sub

#End Region

End Class
