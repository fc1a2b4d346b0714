Imports System.IO.Compression
Imports Kusto

Public Class WordDokumentyTests

    ''' <summary>
    ''' The Dokumenty folder next to the test binaries holds Templates.xml and the Sablony folder,
    ''' as the bad catalog built below mirrors.
    ''' </summary>
    Private Shared ReadOnly Adresar As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dokumenty")

    Private Shared Function Sablona(typ As String) As WordSablona
        ' First throws if no template has the requested customer type.
        Return WordDokumentGenerator.NacitajSablony(Adresar).First(Function(s) s.TypZakaznika = typ)
    End Function

    Private Shared Function Zmluva() As DataRow
        Dim t As New DataTable
        For Each stlpec In {"CisloZmluvy", "Objednavatel", "OdjICO", "OdjUlica", "OdjPSC", "OdjMesto", "AdresaStavby", "KontOsobaObjEmail"}
            t.Columns.Add(stlpec)
        Next
        t.Columns.Add("PredCena", GetType(Decimal))
        t.Columns.Add("OdbSukrOsoba", GetType(Boolean))
        ' PSC is DBNull and DIC has no column, to test how missing values are filled; the price is
        ' a decimal and OdbSukrOsoba a boolean.
        Return t.Rows.Add("Z-2026/7", "Ján Novák", "12345678", "Hlavná 1", DBNull.Value, "Nitra", "Nitra, Dlhá 5", "jan@example.sk", 1000.5D, True)
    End Function

    ''' <summary>
    ''' Hodnoty, ktoré prejdú kontrolou pre každé pole šablóny.
    ''' </summary>
    Private Shared Function Platne(vzor As WordSablona) As Dictionary(Of String, String)
        Dim values = WordDokumentGenerator.Predvypln(Zmluva())
        For Each pole In vzor.Polia
            ' Missing or empty fields get "Text"; numeric, date and range fields are then set to
            ' well-formed values, even when the template lacks them.
            If Not values.ContainsKey(pole) OrElse values(pole) = "" Then values(pole) = "Text"
        Next
        For Each pole In {"CenaBezDPH", "CenaSDPH"}
            values(pole) = "1200"
        Next
        values("DatumPodpisu") = "1.2.2026"
        values("DatumNarodenia") = "3.4.1980"
        values("DodanieDni") = "10"
        values("VyrobaTyzdne") = "12–14"
        Return values
    End Function

    <Fact>
    Public Sub NacitajSablony_ZoshipovanehoKatalogu_ANeplatneKatalogy()
        Dim sablony = WordDokumentGenerator.NacitajSablony(Adresar)
        ' Exactly two templates with a payment mode, consumer then company, in catalog order, plus
        ' at least one with Platby "none".
        Assert.Equal({"consumer", "company"}, sablony.Where(Function(s) s.Platby <> "none").Select(Function(s) s.TypZakaznika))
        Assert.Contains(sablony, Function(s) s.Platby = "none")
        Assert.All(sablony, Sub(s) Assert.NotEmpty(s.Polia))

        ' A temporary catalog: a file path leaving the folder via "../" must give
        ' InvalidDataException, a missing file FileNotFoundException.
        Dim zly = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Directory.CreateDirectory(Path.Combine(zly, "Sablony"))
        File.WriteAllText(Path.Combine(zly, "Templates.xml"), "<Templates><Template file=""../a.docx"" name=""A"" /></Templates>")
        Assert.Throws(Of InvalidDataException)(Function() WordDokumentGenerator.NacitajSablony(zly))
        File.WriteAllText(Path.Combine(zly, "Templates.xml"), "<Templates><Template file=""chyba.docx"" name=""A"" /></Templates>")
        Assert.Throws(Of FileNotFoundException)(Function() WordDokumentGenerator.NacitajSablony(zly))
    End Sub

    <Fact>
    Public Sub Predvypln_ZoZmluvy()
        Dim values = WordDokumentGenerator.Predvypln(Zmluva())
        Assert.Equal("12345678", values("ICO"))
        ' Street and city are joined with ", "; the DBNull postal code is left out.
        Assert.Equal("Hlavná 1, Nitra", values("AdresaObjednavatela"))
        Assert.Equal("", values("DIC"))
        ' A missing column gives an empty string; decimal 1000.5 is written with a decimal comma.
        Assert.Equal("1000,5", values("CenaBezDPH"))
    End Sub

    <Fact>
    Public Sub VypocitajPlatby_PodlaRezimu()
        Dim values As New Dictionary(Of String, String) From {{"CenaSDPH", "1000,06"}, {"CenaBezDPH", "800"}}
        WordDokumentGenerator.VypocitajPlatby(Sablona("consumer"), values)
        ' The consumer mode splits 1000,06 into 750,05 and 250,01, which add back up to the price
        ' with VAT.
        Assert.Equal("750,05", values("PrvaPlatba"))
        Assert.Equal("250,01", values("Doplatok"))

        WordDokumentGenerator.VypocitajPlatby(Sablona("company"), values)
        ' The company mode puts the whole price without VAT, 800, into the first payment with a
        ' zero remainder, both with two decimals.
        Assert.Equal("800,00", values("PrvaPlatba"))
        Assert.Equal("0,00", values("Doplatok"))

        ' A value with a thousands separator does not parse, so both payments are cleared.
        values("CenaBezDPH") = "1.234,50"
        WordDokumentGenerator.VypocitajPlatby(Sablona("company"), values)
        Assert.Equal("", values("PrvaPlatba"))
        Assert.Equal("", values("Doplatok"))
    End Sub

    <Fact>
    Public Sub OverUdaje_ChybajuceAZleUdaje()
        Dim vzor = Sablona("consumer")
        Dim values = Platne(vzor)
        ' Payments are computed first so their fields are present when checked.
        WordDokumentGenerator.VypocitajPlatby(vzor, values)
        Assert.Empty(WordDokumentGenerator.OverUdaje(vzor, values))

        values("Objednavatel") = " "
        values("DatumPodpisu") = "2026-02-01"
        values("CenaBezDPH") = "0"
        ' Blank-only name, zero price and an ISO-style date each give one message; both sides are
        ' sorted because the order is not asserted.
        Assert.Equal({"Doplňte: " & WordDokumentGenerator.NazovPola("Objednavatel"),
                      "Zadajte kladnú sumu: " & WordDokumentGenerator.NazovPola("CenaBezDPH"),
                      "Použite dátum d.M.rrrr: " & WordDokumentGenerator.NazovPola("DatumPodpisu")}.OrderBy(Function(s) s),
                     WordDokumentGenerator.OverUdaje(vzor, values).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub Vytvor_NahradiZnackyAOdmietneExistujuciCielANeznameZnacky()
        Dim vzor = Sablona("company")
        Dim values = Platne(vzor)
        Dim ciel = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".docx")
        WordDokumentGenerator.Vytvor(Adresar, vzor, values, ciel)
        ' A .docx is a zip archive; the body is word/document.xml, which must keep no "{{" marker
        ' and must hold the contract number.
        Using zip = ZipFile.OpenRead(ciel), citac = New StreamReader(zip.GetEntry("word/document.xml").Open())
            Dim xml = citac.ReadToEnd()
            Assert.DoesNotContain("{{", xml)
            Assert.Contains("Z-2026/7", xml)
        End Using
        ' A second run with the same target must fail instead of overwriting it.
        Assert.Throws(Of IOException)(Sub() WordDokumentGenerator.Vytvor(Adresar, vzor, values, ciel))

        ' Šablóna so značkou, ktorú katalóg nepozná.
        Dim kopia = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' The copy needs only the Sablony folder, since the template object is passed in directly.
        Directory.CreateDirectory(Path.Combine(kopia, "Sablony"))
        Dim predloha = Path.Combine(kopia, "Sablony", vzor.Subor)
        File.Copy(Path.Combine(Adresar, "Sablony", vzor.Subor), predloha)
        Using zip = ZipFile.Open(predloha, ZipArchiveMode.Update)
            Dim zaznam = zip.GetEntry("word/document.xml")
            Dim xml As String
            Using citac = New StreamReader(zaznam.Open())
                xml = citac.ReadToEnd()
            End Using
            ' The entry is deleted and created anew so the new text replaces the old one whole.
            zaznam.Delete()
            Using zapis = New StreamWriter(zip.CreateEntry("word/document.xml").Open())
                zapis.Write(xml.Replace("{{CisloZmluvy}}", "{{CisloZmluvy}} {{Nezname}}"))
            End Using
        End Using
        ' An unknown marker must stop generation with its name in the message and leave no output
        ' file.
        Dim chyba = Assert.Throws(Of InvalidDataException)(Sub() WordDokumentGenerator.Vytvor(kopia, vzor, values, ciel & "2.docx"))
        Assert.Contains("Nezname", chyba.Message)
        Assert.False(File.Exists(ciel & "2.docx"))
    End Sub

    <Fact>
    Public Sub F_WordDokument_ZobraziSablonyZmluvy()
        Using okno = New F_WordDokument(Zmluva(), Adresar)
            okno.Show()
            Dim vyber = okno.Controls(0).Controls.OfType(Of ComboBox)().Single()
            Dim polia = okno.Controls(0).Controls.OfType(Of DataGridView)().Single()
            ' One ComboBox and one DataGridView inside the first control; three templates, the
            ' first selected and one grid row per field.
            Assert.Equal(3, vyber.Items.Count)
            Assert.Equal(vyber.Items(0).ToString(), CType(vyber.SelectedItem, WordSablona).Nazov)
            Assert.Equal(CType(vyber.SelectedItem, WordSablona).Polia.Count, polia.Rows.Count)

            ' Zmluva spotrebiteľa: upozorní len vzor pre firmu, nie protokol pre každého zákazníka.
            Dim upozornenie = okno.Controls(0).Controls.OfType(Of Label)().Last()
            ' Selecting by index finds the template by its type; the warning label must change
            ' with the selection.
            vyber.SelectedIndex = vyber.Items.Cast(Of WordSablona)().ToList().FindIndex(Function(s) s.TypZakaznika = "company")
            Assert.Contains("líši", upozornenie.Text)
            vyber.SelectedIndex = vyber.Items.Cast(Of WordSablona)().ToList().FindIndex(Function(s) s.Platby = "none")
            Assert.DoesNotContain("líši", upozornenie.Text)
        End Using
    End Sub

End Class
