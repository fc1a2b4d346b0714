Imports System.Reflection
Imports Kusto

Public Class PracPostTests

    <Fact>
    Public Sub NovyPost_PrazdnyNazovOdmietnuty_SNazvomUlozenyAZoznamObnoveny()
        Using db As New Databaza(), dialogy As New Dialogy()
            db.Prihlas()
            Dim posty = New F_PracPosty()
            posty.Show()
            ' The click returns with the editor still open, so the test fetches it from OpenForms
            ' rather than holding a reference.
            Najdi(Of Button)(posty, "Nový").PerformClick()
            Dim post = OtvoreneOkno(Of F_PracPost)()
            ' Counted before the empty save so the test can show that the rejected OK inserted no
            ' row.
            Dim pocet = db.Hodnota("SELECT COUNT(*) FROM T_PracPosty")

            ' The default Dialogy answers OK to the validation message, and the form must stay
            ' open.
            post.BTOk.PerformClick()
            Assert.Contains("Chyba: Chyby zadania, doplnte povinné údaje.", dialogy.Hlasenia)
            Assert.Equal("Zadajte.", post.DxErrorProvider1.GetError(post.PracPostTextEdit))
            Assert.False(post.IsDisposed)
            Assert.Equal(pocet, db.Hodnota("SELECT COUNT(*) FROM T_PracPosty"))

            ' Ako používateľ: napíše názov a klikne na OK, čím editor stratí fokus.
            post.PracPostTextEdit.Focus()
            post.PracPostTextEdit.Text = "Skladník"
            ' Moving focus away from the editor before the click makes its typed value count, as
            ' the user's own OK click would.
            post.BTOk.Focus()
            post.BTOk.PerformClick()
            Assert.True(post.IsDisposed)
            Dim kod = CInt(db.Hodnota("SELECT KodPracPost FROM T_PracPosty WHERE PracPost = 'Skladník'"))
            ' Vyt must hold the logged-in user's code and DatVyt a timestamp, both filled by the
            ' save.
            Assert.Equal(F_Main.LoginUser.KodUser, CInt(db.Hodnota("SELECT Vyt FROM T_PracPosty WHERE KodPracPost = " & kod)))
            Assert.IsType(Of DateTime)(db.Hodnota("SELECT DatVyt FROM T_PracPosty WHERE KodPracPost = " & kod))
            ' After the save, the list's current row moves to the new post and the cached
            ' ParamProg table includes it.
            Assert.Equal(kod, posty.Controls.OfType(Of DataGridView)().Single().CurrentRow.Cells("KodPracPost").Value)
            Assert.Contains(F_Main.ParamProg.PracPosty.Rows.Cast(Of DataRow), Function(r) CInt(r("KodPracPost")) = kod)
        End Using
    End Sub

    <Fact>
    Public Sub ExistujuciPost_UpravaUlozenaBezOtazky_StornoSaPyta()
        ' The one queued No answers the storno question; a save of an existing post must not ask
        ' anything.
        Using db As New Databaza(), dialogy As New Dialogy(DialogResult.No)
            db.Prihlas()
            Dim post = New F_PracPost() With {.KodPracPost = 2}
            post.Show()
            Assert.Equal("Vedúci výroby", post.PracPostTextEdit.Text)
            Assert.Equal("Riaditeľ spoločnosti", post.NadrPostLookUpEdit.Text)
            post.PracPostTextEdit.Focus()
            post.PracPostTextEdit.Text = "Vedúci výroby a údržby"
            post.BTOk.Focus()
            post.BTOk.PerformClick()
            Assert.Empty(dialogy.Hlasenia)
            Assert.True(post.IsDisposed)
            Assert.Equal("Vedúci výroby a údržby", db.Hodnota("SELECT PracPost FROM T_PracPosty WHERE KodPracPost = 2"))

            post = New F_PracPost() With {.KodPracPost = 2}
            post.Show()
            post.UcelTextEdit.Focus()
            post.UcelTextEdit.Text = "Neuložené"
            post.btStorno.Focus()
            post.btStorno.PerformClick()
            ' Exactly one message, the storno question; because it was answered No the form stays
            ' open with its unsaved change.
            Assert.Equal({"Upozornenie: Došlo k zmenám, zmenené údaje budú stratené. Pokračovať?"}, dialogy.Hlasenia)
            Assert.False(post.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub NovyPostZoStruktury_OddelenieADiviziaVybranehoPostu()
        Using db As New Databaza()
            db.Prihlas()
            Dim struktura = New F_OrgStrukt()
            struktura.Show()
            ' Selecting post 5 in the tree makes the new post inherit that post's department and
            ' division.
            struktura.ObnovitPracPosty(5)
            Najdi(Of Button)(struktura, "Nový post").PerformClick()
            Dim post = OtvoreneOkno(Of F_PracPost)()
            Assert.Equal("Obchod", post.KodOddLookUpEdit.Text)
            Assert.Equal("Pozemné stavby", post.KodDivLookUpEdit.Text)

            post.PracPostTextEdit.Focus()
            post.PracPostTextEdit.Text = "Referent"
            post.BTOk.Focus()
            post.BTOk.PerformClick()
            Assert.True(post.IsDisposed)
            ' KodOdd 3 and KodDiv 1 are the seed codes behind the department and division names
            ' shown above.
            Assert.Equal(1, CInt(db.Hodnota("SELECT COUNT(*) FROM T_PracPosty WHERE PracPost = 'Referent' AND KodOdd = 3 AND KodDiv = 1")))
            Assert.Equal("Referent", struktura.Controls.OfType(Of TreeView)().Single().SelectedNode.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PodriadenePosty_PostySNadriadenymTymtoPostom()
        Using db As New Databaza()
            db.Prihlas()
            Dim post = New F_PracPost() With {.KodPracPost = 1}
            post.Show()
            ' Posts whose superior is post 1; sorted so the check does not depend on row order.
            Assert.Equal({"Projektant", "Vedúci obchodu", "Vedúci výroby"}, post.SQLDataDS.V_PracPosty.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("PracPost"))).OrderBy(Function(x) x))
        End Using
    End Sub

    <Fact>
    Public Sub PriradenieUzivatela_DruhykratOdmietnute()
        Using db As New Databaza(), dialogy As New Dialogy()
            db.Prihlas()
            ' Picks the lowest active user not yet assigned to position 1, so the first assignment
            ' succeeds and the second repeats it.
            Dim kodUziv = CInt(db.Hodnota("SELECT MIN(KodUziv) FROM T_Uzivatelia WHERE Aktiv = 1 AND KodUziv NOT IN (SELECT KodUziv FROM T_Uzivatel_PracPosty WHERE KodPracPoz = 1)"))
            Dim post = New F_PracPost() With {.KodPracPost = 1}
            post.Show()
            post.XtraTabControl1.SelectedTabPage = post.tabPracovnici
            For i = 1 To 2
                ' F_Uzivatelia opens modally and PerformClick blocks, so the handler that picks
                ' the user and clicks "Priradiť" must be registered before each click.
                dialogy.Ked(Of F_Uzivatelia)(Sub(okno)
                                                 Dim zoznam = okno.Controls.OfType(Of DataGridView)().Single()
                                                 zoznam.CurrentCell = zoznam.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("KodUziv").Value) = kodUziv).Cells(1)
                                                 Najdi(Of Button)(okno, "Priradiť").PerformClick()
                                             End Sub)
                post.btnPridatPrac.PerformClick()
            Next
            ' Only the repeated assignment produces a message, and the database keeps a single
            ' row.
            Assert.Equal({"Upozornenie.: Tento užívateľ už je do tejto pracovnej pozície zaradený."}, dialogy.Hlasenia)
            Assert.Equal(1, CInt(db.Hodnota("SELECT COUNT(*) FROM T_Uzivatel_PracPosty WHERE KodPracPoz = 1 AND KodUziv = " & kodUziv)))
            Assert.Equal(kodUziv, post.gwUziv.GetFocusedRowCellValue(post.colKodUziv))
            ' The tab caption reads shown users / all assignments of the post, e.g. "Pracovníci
            ' (1/2)" when one of two assigned users is valid.
            Assert.Equal($"Pracovníci ({post.SQLDataDS.V_Uzivatelia.Rows.Count}/{db.Hodnota("SELECT COUNT(*) FROM T_Uzivatel_PracPosty WHERE KodPracPoz = 1")})", post.tabPracovnici.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Pracovnici_IbaPlatneAPocetVZalozke_VymazanieSaPyta()
        ' First deletion prompt answered No, so nothing is deleted; the second gets Yes.
        Using db As New Databaza(), dialogy As New Dialogy(DialogResult.No, DialogResult.Yes)
            db.Prihlas()
            Dim post = New F_PracPost() With {.KodPracPost = 4}
            post.Show()
            Assert.Equal({"Ján Novák"}, post.SQLDataDS.V_Uzivatelia.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Meno"))))
            ' Post 4 has two assignments but only one valid user, so the filtered list shows one
            ' row out of two.
            Assert.Equal("Pracovníci (1/2)", post.tabPracovnici.Text)

            post.XtraTabControl1.SelectedTabPage = post.tabPracovnici
            Dim priradeny = "SELECT COUNT(*) FROM T_Uzivatel_PracPosty WHERE KodPracPoz = 4 AND KodUziv = 2"
            post.btnZmazPrac.PerformClick()
            Assert.Equal({"Upozornenie: Zmazať záznam?"}, dialogy.Hlasenia)
            Assert.Equal(1, CInt(db.Hodnota(priradeny)))
            post.btnZmazPrac.PerformClick()
            Assert.Equal(0, CInt(db.Hodnota(priradeny)))
            Assert.Empty(post.SQLDataDS.V_Uzivatelia.Rows)
            ' After deleting the valid user, none is shown and one assignment remains.
            Assert.Equal("Pracovníci (0/1)", post.tabPracovnici.Text)

            ' Bez "Iba platné" zoznam ukáže aj neplatného pracovníka.
            post.eIbaPlatne.Checked = False
            ' Unchecking the filter reloads the list at once, showing the remaining invalid user.
            Assert.Equal({"Peter Horváth"}, post.SQLDataDS.V_Uzivatelia.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Meno"))))
        End Using
    End Sub

    <Fact>
    Public Sub SuborPretiahnuty_UlozenyAZmazany()
        Using db As New Databaza(), dialogy As New Dialogy(DialogResult.Yes)
            db.Prihlas()
            Dim subor = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
            File.WriteAllText(subor, "náplň práce")
            Dim post = New F_PracPost() With {.KodPracPost = 2}
            post.Show()
            post.XtraTabControl1.SelectedTabPage = post.tabSubory
            ' A FileDrop payload with one path, built as the shell would deliver it on a drop.
            Dim pustenie = New DragEventArgs(New DataObject(DataFormats.FileDrop, {subor}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            ' OnDragDrop is protected, so it is invoked through reflection on the files grid to
            ' raise its DragDrop handling.
            GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(post.grSubory, {pustenie})

            Assert.Equal(Path.GetFileName(subor), post.gwSubory.GetFocusedRowCellValue(post.colNazovSuboru))
            ' The copy is expected under the files folder in subfolders "8" and the post code 2,
            ' keeping its file name.
            Dim ulozeny = Path.Combine(Global.Kusto.My.MySettings.Default.SuboryAdresar, "8", "2", Path.GetFileName(subor))
            Assert.Equal("náplň práce", File.ReadAllText(ulozeny))

            ' The queued Yes confirms deletion, which removes the stored file, its T_Subory row
            ' and the grid row.
            post.btnZmazatSub.PerformClick()
            Assert.False(File.Exists(ulozeny))
            Assert.Equal(0, CInt(db.Hodnota("SELECT COUNT(*) FROM T_Subory WHERE KodPracPoz = 2")))
            Assert.Equal(0, post.SQLDataDS.V_Subory.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Start_NeznamyUcet_ProgramSaUkonci()
        Using db As New Databaza(), dialogy As New Dialogy()
            ' Deactivating root before login leaves the OS account (root renamed by Prihlas)
            ' inactive, so login must fail.
            db.Hodnota("UPDATE T_Uzivatelia SET Aktiv = 0 WHERE Login = 'root'")
            Dim hlavne = db.Prihlas()
            ' Exactly one login message naming the OS user, and the main form is not left visible.
            Assert.Single(dialogy.Hlasenia, Function(h) h.StartsWith("Prihlásenie: Používateľ " & Environment.UserName))
            Assert.False(hlavne.Visible)
        End Using
    End Sub

End Class
