' A user control for viewing and editing a contract's list of material items, held in a DataTable
' that MaterialPredpisRepository loads and saves. Nacitaj is the entry point: it stores the
' contract key and the edit permission, reloads the table, status and verzia, and enables the
' editing controls only after a successful load. The add, delete and save actions first commit the
' grid's active editor through DokonciEditaciu, and any change resets the status to
' "Rozpracovaný". Saving reloads the control afterwards, and MoznoZahoditZmeny lets a host ask
' before pending edits are discarded.
Imports DevExpress.XtraEditors

Public Class MaterialPredpisControl
    Private table As DataTable
    Private kod As Integer?
    Private editovat As Boolean
    Private verzia() As Byte
    ''' <summary>
    ''' Status as last loaded or saved; MoznoZahoditZmeny and UlozitPredpis compare the edited
    ''' status against it to detect a change.
    ''' </summary>
    Private povodnyStav As String = "Rozpracovaný"
    ''' <summary>
    ''' Set while Nacitaj fills the table, so PolozkaZmenena does not mark the freshly loaded data
    ''' as in progress.
    ''' </summary>
    Private nacitavam As Boolean

    Public Sub New()
        InitializeComponent()

        AddHandler gw.PopupMenuShowing, Sub(sender, e) M_Grids.gridview_PopupMenuShowing(gw, e)
        AddHandler gw.RowStyle, AddressOf M_Grids.ZmenaStyluAutoFind
        AddHandler gr.KeyDown, Sub(sender, e) M_Grids.grid_KeyDown(gr, e)

        AddHandler pridat.Click, AddressOf PridatPolozku
        AddHandler zmazat.Click, AddressOf ZmazatPolozku
        AddHandler ulozit.Click, AddressOf UlozitPredpis
        ' Reloads only after the user agrees to drop pending edits.
        AddHandler obnovit.Click, Sub(sender, e)
                                      If MoznoZahoditZmeny() Then Nacitaj(kod, editovat)
                                  End Sub

        NastavPristup(False)
    End Sub

    ''' <summary>
    ''' Editing needs both a successful load and edit permission, but refresh depends only on having
    ''' a key, so it stays enabled after a failed load.
    ''' </summary>
    Private Sub NastavPristup(available As Boolean)
        gw.OptionsBehavior.Editable = available AndAlso editovat
        gw.OptionsBehavior.ReadOnly = Not (available AndAlso editovat)

        stav.Enabled = available AndAlso editovat
        pridat.Enabled = available AndAlso editovat
        zmazat.Enabled = available AndAlso editovat
        ulozit.Enabled = available AndAlso editovat
        obnovit.Enabled = kod.HasValue
    End Sub

    Public Sub Nacitaj(kodZmluva As Integer?, mozeEditovat As Boolean)
        kod = kodZmluva
        editovat = mozeEditovat

        NastavPristup(False)

        ' The old table's handler is removed before the table is replaced, so a stale table can no
        ' longer change the status.
        If Not table Is Nothing Then RemoveHandler table.ColumnChanged, AddressOf PolozkaZmenena
        table = Nothing
        source.DataSource = Nothing
        gr.DataSource = source

        nacitavam = True
        Try

            ' A contract without a key leaves table as Nothing and the controls disabled, so every
            ' button guard and MoznoZahoditZmeny treat the control as empty.
            If Not kod.HasValue Then
                info.Text = "Novú zmluvu najprv uložte cez OK a znova otvorte."
                stav.EditValue = "Rozpracovaný"
                Return
            End If

            table = MaterialPredpisRepository.Nacitaj(My.Settings.ConnString, kod.Value, povodnyStav, verzia)
            source.DataSource = table
            ' The status shown is taken from povodnyStav after the repository call.
            stav.EditValue = povodnyStav

            AddHandler table.ColumnChanged, AddressOf PolozkaZmenena

            NastavPristup(True)
            info.Text = "Predpis sa ukladá samostatne tlačidlom Uložiť predpis. OK/Storno zmluvy nemení už uložený predpis."
        Catch ex As SqlClient.SqlException
            ' SQL Server error 208 means an invalid object name; it is reported as tables not yet
            ' installed, without an error dialog.
            If ex.Number = 208 Then
                info.Text = "Tabuľky predpisu materiálu ešte nie sú nainštalované."
            Else
                info.Text = "Predpis sa nepodarilo načítať. Použite Obnoviť."
                zobr_chybu("Predpis materiálu" & vbCrLf & ex.Message)
            End If
        Catch ex As Exception
            info.Text = "Predpis sa nepodarilo načítať. Použite Obnoviť."
            zobr_chybu("Predpis materiálu" & vbCrLf & ex.Message)
        Finally
            nacitavam = False
        End Try
    End Sub

    Private Sub PolozkaZmenena(sender As Object, e As System.Data.DataColumnChangeEventArgs)
        If nacitavam Then Return

        stav.EditValue = "Rozpracovaný"
    End Sub

    Private Function DokonciEditaciu() As Boolean
        ' Pushes the active cell editor's value into its row; if the grid rejects it, callers stop
        ' without acting.
        If Not gw.PostEditor OrElse Not gw.UpdateCurrentRow Then Return False

        source.EndEdit()
        Return True
    End Function

    Private Sub PridatPolozku(sender As Object, e As EventArgs)
        Try
            If Not editovat OrElse table Is Nothing OrElse Not DokonciEditaciu Then Return
            ' The new order number is one more than the highest Poradie among non-deleted rows,
            ' starting at 1; for example, rows 1 and 3 plus a deleted 5 give 4. Deleted rows are
            ' skipped because reading their values throws.
            Dim poradie = 1

            For Each row As DataRow In table.Rows
                If row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull("Poradie") Then _
                    poradie = Math.Max(poradie, CInt(row("Poradie")) + 1)
            Next

            ' Filters are cleared so the new row is visible and LocateByValue can find it to focus
            ' it.
            gw.ClearColumnsFilter()
            gw.ActiveFilterString = ""

            Dim newRow As DataRow = table.NewRow
            newRow("Poradie") = poradie
            newRow("Nazov") = ""
            table.Rows.Add(newRow)

            stav.EditValue = "Rozpracovaný"
            gw.FocusedRowHandle = gw.LocateByValue("Poradie", poradie)
            gw.FocusedColumn = gw.Columns("Nazov")

            gr.Focus()
            gw.ShowEditor()
        Catch ex As Exception
            zobr_chybu("Pridanie materiálu" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub ZmazatPolozku(sender As Object, e As EventArgs)
        Try
            If Not editovat OrElse table Is Nothing OrElse Not DokonciEditaciu Then Return

            ' The rows are collected before any is deleted, so deleting cannot shift the grid
            ' handles still being read.
            Dim vybrane As New List(Of DataRow)
            For Each handle As Integer In gw.GetSelectedRows
                Dim row = gw.GetDataRow(handle)
                If Not row Is Nothing Then vybrane.Add(row)
            Next

            If vybrane.Count = 0 Then Return

            If XtraMessageBox.Show(Me.FindForm, "Zmazať vybrané položky predpisu (" & vybrane.Count & ")?",
                                   "Predpis materiálu", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes _
            Then Return

            For Each row In vybrane
                row.Delete()
            Next
            stav.EditValue = "Rozpracovaný"
        Catch ex As Exception
            zobr_chybu("Zmazanie materiálu" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub UlozitPredpis(sender As Object, e As EventArgs)
        Try
            If Not editovat OrElse table Is Nothing OrElse Not DokonciEditaciu Then Return

            Dim novyStav = Convert.ToString(stav.EditValue)
            ' This check runs before anything is written; if it throws, the catch shows the
            ' message and nothing is saved.
            MaterialPredpisRepository.OverPolozky(table, novyStav)

            ' Confirmation is asked only when saving as "Schválený" and either the status changed
            ' or rows have pending changes; answering No aborts the save.
            If novyStav = "Schválený" AndAlso (povodnyStav <> novyStav OrElse (table.GetChanges IsNot Nothing)) AndAlso
               XtraMessageBox.Show(Me.FindForm, "Potvrdzujete, že predpis obsahuje všetok materiál a príslušenstvo potrebné na výrobu zmluvy?",
                                   "Predpis materiálu", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes _
            Then Return
            MaterialPredpisRepository.Uloz(My.Settings.ConnString, kod.Value, table, novyStav, verzia)
            table.AcceptChanges()
            povodnyStav = novyStav
            ' After the reload, table may be Nothing if loading failed, which is why the success
            ' text is guarded.
            Nacitaj(kod, editovat)
            If Not table Is Nothing Then _
                info.Text = "Predpis bol uložený. OK/Storno zmluvy nemení už uložený predpis."
        Catch ex As Exception
            zobr_chybu("Uloženie predpisu materiálu" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when nothing is loaded, or when no rows changed and the status equals
    ''' povodnyStav. Returns False if the editor cannot be committed or an error occurs; otherwise
    ''' the user decides.
    ''' </summary>
    Public Function MoznoZahoditZmeny() As Boolean
        Try
            If table Is Nothing Then
                Return True
            ElseIf Not DokonciEditaciu Then
                Return False
            ElseIf table.GetChanges Is Nothing AndAlso Convert.ToString(stav.EditValue) = povodnyStav Then
                Return True
            End If

            Return XtraMessageBox.Show(Me.FindForm, "Predpis materiálu obsahuje neuložené zmeny. Zahodiť ich?",
                                       "Predpis materiálu", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
        Catch ex As Exception
            zobr_chybu("Predpis materiálu" & vbCrLf & ex.Message)
            Return False
        End Try
    End Function
End Class
