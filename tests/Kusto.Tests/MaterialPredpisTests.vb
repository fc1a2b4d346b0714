' Checks MaterialPredpisRepository and MaterialPredpisControl against a Databaza test database.
' Nacitaj hands out a version byte array that must go back into Uloz, and a stale one makes the
' save fail. OverPolozky is tested on a plain all-string table, breaking one rule at a time. The
' control tests click its buttons on a shown form and read the info label and the database.
Imports Kusto

Public Class MaterialPredpisTests

    ''' <summary>
    ''' Sets only order and name; the reload below expects Mnozstvo to come back as 1.
    ''' </summary>
    Private Shared Sub Pridaj(table As DataTable, poradie As Integer, nazov As String)
        Dim row = table.NewRow()
        row("Poradie") = poradie
        row("Nazov") = nazov
        table.Rows.Add(row)
    End Sub

    <Fact>
    Public Sub Uloz_ANacitaj_ZmazanaPolozkaAKonfliktVerzie()
        Using db As New Databaza()
            Dim stav As String = Nothing, verzia As Byte() = Nothing
            ' Contract 3 has nothing saved yet: the table is empty, the state reads Rozpracovaný
            ' and the version is Nothing, which Uloz accepts for a first save.
            Dim table = MaterialPredpisRepository.Nacitaj(db.ConnString, 3, stav, verzia)
            Assert.Equal("Rozpracovaný", stav)
            Assert.Null(verzia)
            Pridaj(table, 1, "Profil")
            Pridaj(table, 2, "Kotva")
            MaterialPredpisRepository.Uloz(db.ConnString, 3, table, "Rozpracovaný", verzia)

            table = MaterialPredpisRepository.Nacitaj(db.ConnString, 3, stav, verzia)
            Assert.Equal({"Profil", "Kotva"}, table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Nazov"))))
            Assert.Equal(1D, CDec(table.Rows(0)("Mnozstvo")))
            Dim staraVerzia = verzia
            table.Rows(1).Delete()
            table.Rows(0)("Mnozstvo") = 2.5D
            MaterialPredpisRepository.Uloz(db.ConnString, 3, table, "Schválený", verzia)

            table = MaterialPredpisRepository.Nacitaj(db.ConnString, 3, stav, verzia)
            Assert.Equal("Schválený", stav)
            Assert.Equal(2.5D, CDec(table.Rows.Cast(Of DataRow).Single()("Mnozstvo")))
            Assert.NotEqual(staraVerzia, verzia)
            table.Rows(0)("Nazov") = "Iný profil"
            ' A save with the stale version throws, and the stored name stays Profil, so nothing
            ' from the rejected save is written.
            Assert.Throws(Of DBConcurrencyException)(Sub() MaterialPredpisRepository.Uloz(db.ConnString, 3, table, "Rozpracovaný", staraVerzia))
            Assert.Equal("Profil", db.Hodnota("SELECT Nazov FROM T_Zmluvy_MaterialPolozky WHERE KodZmluva = 3"))
        End Using
    End Sub

    <Fact>
    Public Sub OverPolozky_Pravidla()
        Dim table As New DataTable
        For Each stlpec In {"Poradie", "Typ", "Nazov", "Oznacenie", "Specifikacia", "Mnozstvo", "MJ", "Poznamka"}
            table.Columns.Add(stlpec)
        Next
        ' Resets the table to one valid row, applies one change and returns the message
        ' OverPolozky throws. It fails the test if the change is accepted.
        Dim chyba = Function(uprav As Action(Of DataRow), stav As String) As String
                        table.Clear()
                        Dim row = table.Rows.Add(1, "Materiál", "Profil", "", "", "1", "ks", "")
                        uprav(row)
                        Return Assert.Throws(Of ArgumentException)(Sub() MaterialPredpisRepository.OverPolozky(table, stav)).Message
                    End Function
        ' The cases break one rule each: a repeated Poradie, an unknown Typ, a whitespace-only MJ,
        ' a quantity with five decimals, and in the Schválený state, a predpis with no rows.
        Assert.Contains("poradie", chyba(Sub(r) table.Rows.Add(1, "Materiál", "Kotva", "", "", "1", "ks", ""), "Rozpracovaný"))
        Assert.Contains("typ", chyba(Sub(r) r("Typ") = "Služba", "Rozpracovaný"))
        Assert.Contains("názov a mernú jednotku", chyba(Sub(r) r("MJ") = " ", "Rozpracovaný"))
        Assert.Contains("Množstvo", chyba(Sub(r) r("Mnozstvo") = "1.23456", "Rozpracovaný"))
        Assert.Contains("Prázdny predpis", chyba(Sub(r) r.Delete(), "Schválený"))
        table.Clear()
        table.Rows.Add(1, "Príslušenstvo", "Kotva", "", "", "2.5", "ks", "")
        MaterialPredpisRepository.OverPolozky(table, "Schválený")
    End Sub

    <Fact>
    Public Sub Control_BezDoplnku_HlasiNenainstalovane()
        ' With sDoplnkom:=False the predpis tables are absent, so loading must report that and
        ' leave adding disabled.
        Using db As New Databaza(sDoplnkom:=False), okno As New Form, predpis As New MaterialPredpisControl With {.Dock = DockStyle.Fill}
            okno.Controls.Add(predpis)
            okno.Show()
            predpis.Nacitaj(1, True)
            Assert.Equal("Tabuľky predpisu materiálu ešte nie sú nainštalované.", predpis.info.Text)
            Assert.False(predpis.pridat.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Control_PridatAUlozitTlacidlami()
        Using db As New Databaza(), okno As New Form, predpis As New MaterialPredpisControl With {.Dock = DockStyle.Fill}
            okno.Controls.Add(predpis)
            okno.Show()
            predpis.Nacitaj(3, True)
            ' Each click appends a row numbered one past the last, giving 1 and 2 on an empty
            ' predpis.
            predpis.pridat.PerformClick()
            predpis.pridat.PerformClick()
            Dim polozky = CType(predpis.source.DataSource, DataTable)
            Assert.Equal({1, 2}, polozky.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Poradie"))))
            polozky.Rows(0)("Nazov") = "Profil"
            polozky.Rows(1)("Nazov") = "Kotva"
            predpis.ulozit.PerformClick()
            Assert.StartsWith("Predpis bol uložený.", predpis.info.Text)
            Assert.Equal(2, CInt(db.Hodnota("SELECT COUNT(*) FROM T_Zmluvy_MaterialPolozky WHERE KodZmluva = 3")))
            Assert.True(predpis.MoznoZahoditZmeny())
        End Using
    End Sub

End Class
