' Fills Word .docx templates with contract data. A catalog XML lists each template's file,
' customer type, payment scheme and field keys. Values are prefilled from a DataRow and then
' completed by the caller. Vytvor runs the steps in a fixed order: derive the payment amounts,
' validate every declared field, then copy the template archive entry by entry while replacing
' {{Key}} markers in WordprocessingML text nodes. The finished document gets its target name only
' after the markers found match the catalog's field list.
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class WordDokumentGenerator

    ''' <summary>
    ''' Used both to read DataRow values and to format computed amounts, so figures come out with
    ''' comma decimals.
    ''' </summary>
    Public Shared ReadOnly SlovenskaKultura As CultureInfo = CultureInfo.GetCultureInfo("sk-SK")

    ''' <summary>
    ''' Matches markers such as {{CenaSDPH}}: a letter followed by letters or digits, captured as
    ''' group 1, so keys cannot contain spaces or punctuation.
    ''' </summary>
    Private Shared ReadOnly Marker As New Regex("\{\{([A-Za-z][A-Za-z0-9]*)\}\}")

    ''' <summary>
    ''' Every member is shared, and the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns one WordSablona per Template element, in document order, with its Field keys as
    ''' Polia. It throws on the first bad or missing template instead of skipping it.
    ''' </summary>
    Public Shared Function NacitajSablony(adresar As String) As List(Of WordSablona)
        Dim vysledok As New List(Of WordSablona)
        Dim katalog = XDocument.Load(System.IO.Path.Combine(adresar, "Templates.xml"))

        For Each element In katalog.Root.Elements("Template")
            Dim subor = CStr(element.Attribute("file"))
            ' Comparing GetFileName with the raw value rejects any directory part, so the name can
            ' only point inside the Sablony folder. The extension comparison is case-sensitive.
            If String.IsNullOrWhiteSpace(subor) OrElse IO.Path.GetFileName(subor) <> subor OrElse IO.Path.GetExtension(subor) <> ".docx" Then
                Throw New InvalidDataException("Neplatný názov súboru šablóny.")
            End If
            If Not File.Exists(System.IO.Path.Combine(adresar, "Sablony", subor)) Then
                Throw New FileNotFoundException("Chýba šablóna " & subor)
            End If
            vysledok.Add(New WordSablona With {
                .Nazov = CStr(element.Attribute("name")),
                .Subor = subor,
                .TypZakaznika = CStr(element.Attribute("customer")),
                .Platby = CStr(element.Attribute("payment")),
                .Upozornenie = CStr(element.Attribute("warning")),
                .Polia = element.Elements("Field").Select(Function(f) CStr(f.Attribute("key"))).ToList()
                })
        Next
        Return vysledok
    End Function

    ''' <summary>
    ''' Returns an empty string, never Nothing, when the row is missing, lacks the column or holds
    ''' DBNull, so callers can test for "" alone.
    ''' </summary>
    Public Shared Function Hodnota(row As DataRow, stlpec As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(stlpec) OrElse row.IsNull(stlpec) Then Return ""
        Return Convert.ToString(row(stlpec), SlovenskaKultura).Trim()
    End Function

    ''' <summary>
    ''' The keys on the left are field keys and the values are column names. A missing column simply
    ''' yields an empty value.
    ''' </summary>
    Public Shared Function Predvypln(row As DataRow) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim zdroj As New Dictionary(Of String, String) From {
            {"CisloZmluvy", "CisloZmluvy"},
            {"Objednavatel", "Objednavatel"},
            {"ICO", "OdjICO"},
            {"DIC", "OdbDic"},
            {"ICDPH", "OdbIcDPH"},
            {"Email", "KontOsobaObjEmail"},
            {"Telefon", "KontOsobaObjTel"},
            {"AdresaStavby", "AdresaStavby"}
        }
        For Each pair In zdroj
            values(pair.Key) = Hodnota(row, pair.Value)
        Next
        ' Empty parts are skipped when joining. Street Hlavná 1, PSC 81101 and city Bratislava
        ' give "Hlavná 1, 81101 Bratislava", while a city alone gives "Bratislava" with no stray
        ' comma or space.
        Dim miesto = String.Join(" ", {Hodnota(row, "OdjPSC"), Hodnota(row, "OdjMesto")}.Where(Function(s) s <> ""))
        values("AdresaObjednavatela") = String.Join(", ", {Hodnota(row, "OdjUlica"), miesto}.Where(Function(s) s <> ""))
        values("CenaBezDPH") = Hodnota(row, "PredCena")
        Return values
    End Function

    ''' <summary>
    ''' Maps a field key to its Slovak label for messages, and returns unknown keys unchanged.
    ''' </summary>
    Public Shared Function NazovPola(key As String) As String
        Dim nazvy As New Dictionary(Of String, String) From {
        {"CisloZmluvy", "Číslo zákazky"},
        {"Objednavatel", "Objednávateľ / meno a priezvisko"},
        {"AdresaObjednavatela", "Sídlo / trvalý pobyt"},
        {"AdresaStavby", "Miesto montáže"},
        {"Telefon", "Telefón"},
        {"Email", "E-mail"},
        {"ICO", "IČO"},
        {"DIC", "DIČ"},
        {"ICDPH", "IČ DPH"},
        {"DatumNarodenia", "Dátum narodenia"},
        {"BankaObjednavatela", "Banka objednávateľa"},
        {"UcetObjednavatela", "Účet objednávateľa"},
        {"Zastupeny", "Zastúpený"},
        {"Register", "Zápis v registri"},
        {"RegisterSud", "Obchodný register – súd"},
        {"RegisterOddiel", "Obchodný register – oddiel"},
        {"RegisterVlozka", "Obchodný register – vložka"},
        {"ZivnostRegister", "Živnostenský register"},
        {"ZivnostCislo", "Číslo živnostenského oprávnenia"},
        {"Fax", "Fax"},
        {"CenaBezDPH", "Cena bez DPH (EUR) – overiť"},
        {"CenaSDPH", "Cena s DPH (EUR) / celková platba"},
        {"PrvaPlatba", "Prvá platba (EUR) – vypočítaná"},
        {"Doplatok", "Doplatok (EUR) – vypočítaný"},
        {"DatumPodpisu", "Dátum podpisu / odovzdania"},
        {"MiestoPodpisu", "Miesto podpisu objednávateľa"},
        {"VyrobaTyzdne", "Lehota výroby v týždňoch (napr. 12–14)"},
        {"DodanieDni", "Lehota montáže / dodania v dňoch"},
        {"MiestoDodaniaOdkaz", "Dokument určujúci miesto dodania (v …)"}
        }
        Return If(nazvy.ContainsKey(key), nazvy(key), key)
    End Function

    ''' <summary>
    ''' A field is required when it is in the shared list, or when it is ICO and the template
    ''' targets company customers.
    ''' </summary>
    Public Shared Function Povinne(key As String, sablona As WordSablona) As Boolean
        Dim spolocne = {"Objednavatel", "AdresaObjednavatela", "CisloZmluvy", "AdresaStavby", "CenaBezDPH", "CenaSDPH", "DatumPodpisu", "MiestoPodpisu", "DatumNarodenia", "VyrobaTyzdne", "DodanieDni", "MiestoDodaniaOdkaz", "PrvaPlatba", "Doplatok"}
        Return spolocne.Contains(key) OrElse (sablona.TypZakaznika = "company" AndAlso key = "ICO")
    End Function

    ''' <summary>
    ''' Strips ordinary, no-break (U+00A0) and narrow no-break (U+202F) spaces, then accepts only
    ''' digits with an optional comma or dot and one or two decimals. "1 234,5" gives 1234.5, while
    ''' "1.234,50", "-5" and "12,345" fail.
    ''' </summary>
    Public Shared Function Suma(text As String, ByRef amount As Decimal) As Boolean
        Dim normalizovany = text.Trim().Replace(ChrW(160).ToString(), "").Replace(ChrW(8239).ToString(), "").Replace(" ", "")
        If Not Regex.IsMatch(normalizovany, "^\d+(?:[.,]\d{1,2})?$") Then Return False
        ' Once the regex has passed, swapping the comma for a dot lets the invariant culture parse
        ' either separator.
        Return Decimal.TryParse(normalizovany.Replace(",", "."), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, amount)
    End Function

    ''' <summary>
    ''' "none" leaves the values untouched. "net100" uses the net price as its base, and any other
    ''' scheme uses the gross price.
    ''' </summary>
    Public Shared Sub VypocitajPlatby(sablona As WordSablona, values As Dictionary(Of String, String))
        If sablona.Platby = "none" Then Return
        Dim zakladnyKluc = If(sablona.Platby = "net100", "CenaBezDPH", "CenaSDPH")
        Dim zaklad As Decimal
        ' An absent or unparseable base clears both derived amounts so older results are not kept,
        ' and validation then reports them as missing.
        If Not values.ContainsKey(zakladnyKluc) OrElse Not Suma(values(zakladnyKluc), zaklad) Then
            values("PrvaPlatba") = ""
            values("Doplatok") = ""
            Return
        End If
        ' "gross75" takes 75 % of the base, rounded half away from zero: 1000,10 gives 750,075, so
        ' the first payment is 750,08 and the remainder 250,02. Every other scheme puts the whole
        ' base into the first payment, leaving a zero remainder.
        Dim prva = If(sablona.Platby = "gross75", Decimal.Round(zaklad * 0.75D, 2, MidpointRounding.AwayFromZero), zaklad)
        values("PrvaPlatba") = prva.ToString("N2", SlovenskaKultura)
        values("Doplatok") = (zaklad - prva).ToString("N2", SlovenskaKultura)
    End Sub

    ''' <summary>
    ''' Checks only the fields the template declares. It returns one Slovak message per problem, so
    ''' one field may add several, and an empty list means the values are usable.
    ''' </summary>
    Public Shared Function OverUdaje(sablona As WordSablona, values As Dictionary(Of String, String)) As List(Of String)
        Dim upozornenia As New List(Of String)
        For Each key In sablona.Polia
            Dim text = If(values.ContainsKey(key), values(key).Trim(), "")
            If text = "" Then
                If Povinne(key, sablona) Then upozornenia.Add("Doplňte: " & NazovPola(key))
                Continue For
            End If
            ' Braces could form new markers, and NUL, LF or CR do not survive as plain text inside
            ' a Word text node.
            If text.Contains("{{") OrElse text.Contains("}}") OrElse text.IndexOfAny(New Char() {ControlChars.NullChar, ControlChars.Lf, ControlChars.Cr}) >= 0 Then upozornenia.Add("Neplatný text: " & NazovPola(key))
            If {"CenaBezDPH", "CenaSDPH", "PrvaPlatba", "Doplatok"}.Contains(key) Then
                Dim castka As Decimal
                If Not Suma(text, castka) OrElse castka <= 0D Then upozornenia.Add("Zadajte kladnú sumu: " & NazovPola(key))
            End If
            If key = "DatumPodpisu" OrElse key = "DatumNarodenia" Then
                Dim d As Date
                If Not Date.TryParseExact(text, {"d.M.yyyy", "d. M. yyyy", "dd.MM.yyyy", "dd. MM. yyyy"}, SlovenskaKultura, DateTimeStyles.None, d) Then upozornenia.Add("Použite dátum d.M.rrrr: " & NazovPola(key))
            End If
            If key = "DodanieDni" Then
                Dim dni As Integer
                If Not Integer.TryParse(text, dni) OrElse dni < 1 Then upozornenia.Add("Lehota dodania musí byť kladný počet dní.")
            End If
            ' Allows a single week count or a range with hyphen or en dash, such as 12 or 12 – 14.
            ' Zero and leading zeros are rejected.
            If key = "VyrobaTyzdne" AndAlso Not Regex.IsMatch(text, "^[1-9]\d*(?:\s*[-–]\s*[1-9]\d*)?$") Then upozornenia.Add("Lehota výroby musí byť počet týždňov alebo rozsah, napr. 12–14.")
        Next
        Return upozornenia
    End Function

    ''' <summary>
    ''' Payments are derived before validation so the computed amounts are checked too. All messages
    ''' are thrown together in one InvalidDataException.
    ''' </summary>
    Public Shared Sub Vytvor(adresar As String, sablona As WordSablona, values As Dictionary(Of String, String), ciel As String)
        VypocitajPlatby(sablona, values)
        Dim upozornenia = OverUdaje(sablona, values)
        If upozornenia.Count > 0 Then Throw New InvalidDataException(String.Join(Environment.NewLine, upozornenia))
        If Path.GetExtension(ciel).ToLowerInvariant() <> ".docx" Then Throw New InvalidDataException("Výstup musí mať príponu DOCX.")
        If File.Exists(ciel) Then Throw New IOException("Dokument už existuje. Vyberte nový názov.")

        Dim predloha = System.IO.Path.Combine(adresar, "Sablony", sablona.Subor)
        ' The archive is built under a unique temporary name beside the target, so a failure
        ' leaves nothing at ciel.
        Dim dociel = ciel & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Dim pouzite As New HashSet(Of String)(StringComparer.Ordinal)
        Try
            Using vstup = ZipFile.OpenRead(predloha)
                Using vystup = ZipFile.Open(dociel, ZipArchiveMode.Create)
                    For Each zaznam In vstup.Entries
                        Dim novy = vystup.CreateEntry(zaznam.FullName, CompressionLevel.Optimal)
                        Using dest = novy.Open(), source = zaznam.Open()
                            ' Only XML parts under word/ are parsed, and every other entry is
                            ' copied byte for byte.
                            If zaznam.FullName.StartsWith("word/", StringComparison.Ordinal) AndAlso zaznam.FullName.EndsWith(".xml", StringComparison.Ordinal) Then
                                Dim doc = XDocument.Load(source, LoadOptions.PreserveWhitespace)
                                Dim ns As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
                                ' Each text element is handled on its own, so a marker split
                                ' across several w:t runs is not matched. Assigning Value escapes
                                ' the inserted text for XML.
                                For Each t In doc.Descendants(ns + "t")
                                    t.Value = Marker.Replace(t.Value, Function(m) As String
                                                                                Dim key = m.Groups(1).Value
                                                                                ' A marker whose key the template does not declare,
                                                                                ' or that has no value, aborts the whole build.
                                                                                If Not sablona.Polia.Contains(key) OrElse Not values.ContainsKey(key) Then Throw New InvalidDataException("Neznáme pole šablóny: " & key)
                                                                                pouzite.Add(key)
                                                                                Return values(key)
                                                                            End Function)
                                Next
                                ' leaveOpen leaves the entry stream for the outer Using to close.
                                ' Writing without a BOM and with DisableFormatting keeps the
                                ' part's whitespace as loaded.
                                Using writer As New StreamWriter(dest, New UTF8Encoding(False), 1024, True)
                                    doc.Save(writer, SaveOptions.DisableFormatting)
                                End Using
                            Else
                                source.CopyTo(dest)
                            End If
                        End Using
                    Next
                End Using
            End Using
            ' Catches declared fields that never appeared as a marker. Repeated markers and
            ' duplicate Polia keys do not affect SetEquals.
            If Not pouzite.SetEquals(sablona.Polia) Then Throw New InvalidDataException("Polia šablóny sa nezhodujú s katalógom.")
            ' The move happens only after both archives are closed and the field check has passed.
            File.Move(dociel, ciel)
        Finally
            ' After a successful move the temporary file no longer exists, so it is deleted only
            ' on failure.
            If File.Exists(dociel) Then File.Delete(dociel)
        End Try
    End Sub

End Class
