' Runs the editing form for one work post: starting a new one or loading an existing one,
' validating and saving it, and managing the workers linked to it and the files attached to it.
' The caller sets n, the code properties and ObnovitZoznam before showing the form.
' F_PracPost_Load binds the lookups and calls load_data, which either adds a blank row or loads
' the row by _KodPracPost, then fills the workers, the tab counts, the files and V_PracPosty, all
' keyed by _KodPracPost. Saving runs kontrola and then uloz, which writes through
' T_PracPostyTableAdapter, reads the key back and sets n to 0. Adding files or workers while n = 1
' saves the post first, because the link rows need its key.
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.Utils

Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraRichEdit.API.Native

Imports System.IO

Imports System.Data.SqlClient


Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class F_PracPost
   Inherits DevExpress.XtraEditors.XtraForm

   ''' <summary>
   ''' Exposed as n. Within this class only uloz changes it, back to 0. PridatSubPriamo,
   ''' grSubory_DragDrop and btnPridatPrac_Click test it to decide whether the post must be saved
   ''' first.
   ''' </summary>
   Private _n As Integer = 0
   Private _ObnovitZoznam As Boolean = False

   ''' <summary>
   ''' 1 = nový post, ešte neuložený; 0 = uložený.
   ''' </summary>
   Public Property n() As Integer
      Get
         Return _n
      End Get
      Set(ByVal value As Integer)
         _n = value
      End Set
   End Property

   ''' <summary>
   ''' Read only in BTOk_Click: when True, the opening form is refreshed after a successful save.
   ''' </summary>
   Public Property ObnovitZoznam() As Boolean
      Get
         Return _ObnovitZoznam
      End Get
      Set(ByVal value As Boolean)
         _ObnovitZoznam = value
      End Set
   End Property

   ''' <summary>
   ''' Write-only: the form reads the key only through _KodPracPost. For an existing post (n = 0),
   ''' it must be set before the form loads, because load_data queries by it.
   ''' </summary>
   Public WriteOnly Property KodPracPost() As Object
      Set(ByVal value As Object)
         _KodPracPost = value
      End Set
   End Property

   Public WriteOnly Property KodOdd() As Object
      Set(ByVal value As Object)
         _KodOdd = value
      End Set
   End Property

   Public WriteOnly Property KodDiv() As Object
      Set(ByVal value As Object)
         _KodDiv = value
      End Set
   End Property

   Private Sub F_PracPost_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      ' The data sources are set before load_data fills T_PracPosty, so the bound codes display as
      ' the matching NazovDivizia, NazovOdd and PracPost texts.
      KodDivLookUpEdit.Properties.DataSource = F_Main.ParamProg.Divizie
      KodDivLookUpEdit.Properties.ValueMember = "KodDiv"
      KodDivLookUpEdit.Properties.DisplayMember = "NazovDivizia"
      KodOddLookUpEdit.Properties.DataSource = F_Main.ParamProg.Oddelenia
      KodOddLookUpEdit.Properties.ValueMember = "KodOdd"
      KodOddLookUpEdit.Properties.DisplayMember = "NazovOdd"
      NadrPostLookUpEdit.Properties.DataSource = F_Main.ParamProg.PracPosty
      NadrPostLookUpEdit.Properties.ValueMember = "KodPracPost"
      NadrPostLookUpEdit.Properties.DisplayMember = "PracPost"
      load_data()
   End Sub


   Public Sub load_data()
      Try
         Cursor = Cursors.WaitCursor


         ' n = 1: a blank row is added to the binding source and prefilled. Nothing reaches the
         ' database until uloz runs.
         If n = 1 Then

            TPracPostyBindingSource.AddNew()

            ' Parent codes are copied only when given. An empty value leaves the column as the new
            ' row created it.
            If Not M_Rozne.prazdna(_KodOdd) Then
               TPracPostyBindingSource.Current("KodOdd") = _KodOdd
            End If

            If Not M_Rozne.prazdna(_KodDiv) Then
               TPracPostyBindingSource.Current("KodDiv") = _KodDiv
            End If

            ' Creator and creation time are stamped here, the time coming from
            ' M_Rozne.DateTimeServer.
            TPracPostyBindingSource.Current("Vyt") = F_Main.LoginUser.KodUser
            TPracPostyBindingSource.Current("DatVyt") = M_Rozne.DateTimeServer
            ' EndEdit commits the new row into T_PracPosty and ResetBindings refreshes the bound
            ' editors. The key read next is the one the row holds before any database write; uloz
            ' reads it again after Update.
            TPracPostyBindingSource.EndEdit()
            TPracPostyBindingSource.ResetBindings(False)
            _KodPracPost = TPracPostyBindingSource.Current("KodPracPost")


         Else

         
            Using SqlConnection1 As New SqlClient.SqlConnection(My.Settings.ConnString)
               ' The table is cleared first so that the requested post is the only row, and
               ' therefore the current one.
               Me.SQLDataDS.T_PracPosty.Clear()
               SqlConnection1.Open()

               Dim da As System.Data.SqlClient.SqlDataAdapter
               da = New System.Data.SqlClient.SqlDataAdapter("SELECT * from T_PracPosty where KodPracPost = @KodPracPost", SqlConnection1)
               da.SelectCommand.Parameters.AddWithValue("@KodPracPost", _KodPracPost)
               da.Fill(Me.SQLDataDS, "T_PracPosty")
               SqlConnection1.Close()
            End Using

         End If
         ' These loads run in both branches. For a new post, they query with the new row's key.
         LoadPrac()
         LoadSubory()
         LoadStatistiky()


         LoadPodrPosty()

      Catch ex As Exception

         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      Finally
         ' Runs whether the load succeeded or failed, and empties every SqlClient connection pool
         ' of the process.
         SqlConnection.ClearAllPools()
         Cursor = Cursors.Default
      End Try

   End Sub

   Private Sub LoadPrac()
      Try
         Dim sp As String = ""
         ' The string 'true' is compared with Aktiv; SQL Server converts it to bit 1.
         If eIbaPlatne.Checked Then
            sp = " and Aktiv = 'true' "
         End If

         Using SqlConnection1 As New SqlClient.SqlConnection(My.Settings.ConnString)

            ' The correlated subquery counts the T_Uzivatel_PracPosty link rows for this post and
            ' user. A user is listed when the count is above 0, so duplicate links do not list the
            ' user twice.
            Dim s As String = "SELECT  * from V_Uzivatelia where (select count(KodUzivPracPoz) from T_Uzivatel_PracPosty where KodPracPoz = @KodPracPoz and KodUziv = V_Uzivatelia.KodUziv ) > 0 " & sp
            Me.SQLDataDS.V_Uzivatelia.Clear()
            Dim da As System.Data.SqlClient.SqlDataAdapter
            da = New System.Data.SqlClient.SqlDataAdapter(s, SqlConnection1)
            da.SelectCommand.Parameters.AddWithValue("@KodPracPoz", _KodPracPost)
            da.Fill(Me.SQLDataDS, "V_Uzivatelia")
            SqlConnection1.Close()
         End Using
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      Finally
         SqlConnection.ClearAllPools()
      End Try
   End Sub

   Private Sub eIbaPlatne_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles eIbaPlatne.CheckedChanged
      ' Only the list is reloaded; the tab counts do not depend on this filter.
      LoadPrac()
   End Sub


   ''' <summary>
   ''' Počet pracovníkov postu a z nich platných do záložky Pracovníci, napr. "Pracovníci (3/5)".
   ''' </summary>
   Private Sub LoadStatistiky()
      Try
         Using SqlConnection1 As New SqlClient.SqlConnection(My.Settings.ConnString)
            ' COUNT without GROUP BY always returns exactly one row, so Read succeeds even when no
            ' worker is linked, giving (0/0). Column 1 is the active count and column 0 is the
            ' total.
            Dim cmd As New SqlClient.SqlCommand("SELECT COUNT(*), COUNT(CASE WHEN Aktiv = 1 THEN 1 END) from V_Uzivatelia where KodUziv in (select KodUziv from T_Uzivatel_PracPosty where KodPracPoz = @KodPracPoz)", SqlConnection1)
            cmd.Parameters.AddWithValue("@KodPracPoz", _KodPracPost)
            SqlConnection1.Open()
            Using rd = cmd.ExecuteReader()
               rd.Read()
               tabPracovnici.Text = "Pracovníci (" & rd(1) & "/" & rd(0) & ")"
            End Using
         End Using
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

   Private Sub LoadPodrPosty()
      ' This has no handler of its own, so a failure surfaces in load_data's catch.
      V_PracPostyTableAdapter.FillByNadrPost(SQLDataDS.V_PracPosty, _KodPracPost)
   End Sub

   Public Sub ObnovitPrac(ByVal kodUziv As Object)
      ' The row handle is a position in the grid. With no key given, the same position is
      ' refocused after the reload: after a delete, the row that moved into the removed row's
      ' place gets focus.
      Dim handle As Integer = gwUziv.FocusedRowHandle
      LoadPrac()
      ' Counts change whenever a worker is added or removed, so they are refreshed together with
      ' the list.
      LoadStatistiky()
      If M_Rozne.prazdna(kodUziv) Then
         gwUziv.FocusedRowHandle = handle
      Else
         gwUziv.FocusedRowHandle = gwUziv.LocateByValue("KodUziv", kodUziv)
      End If
   End Sub

   'Konstruktor formulara, nova instancia formulara
   Public Sub New(Optional ByVal FormNaObnovu As Form = Nothing)
      InitializeComponent()
      _FormNaObnovu = FormNaObnovu
   End Sub

   Private Sub btStorno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btStorno.Click
      Me.Close()
   End Sub

   Private Sub BTOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTOk.Click
      
      Try

         If UlozKomplet() Then

            If ObnovitZoznam Then
               'Obnovi zoznam v liste
               If _FormNaObnovu.Name = "F_OrgStrukt" Then
                  DirectCast(_FormNaObnovu, F_OrgStrukt).ObnovitPracPosty(_KodPracPost)
               End If
               If _FormNaObnovu.Name = "F_PracPosty" Then
                  DirectCast(_FormNaObnovu, F_PracPosty).Obnovit(_KodPracPost)
               End If
            End If
            ' The post list is reloaded after every successful save, whether or not ObnovitZoznam
            ' is set.
            F_Main.ParamProg.LoadPracPosty()
            ' Close raises F_PracPost_FormClosing. After Update, the saved T_PracPosty row no
            ' longer counts as a change, so that check does not ask about it.
            Me.Close()
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      Finally
         SqlConnection.ClearAllPools()
      End Try
   End Sub

   Private Function UlozKomplet() As Boolean
      Try
         ' kontrola returns -1 when a required field is empty, and 1 otherwise.
         If kontrola() = -1 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Chyby zadania, doplnte povinné údaje.", "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
         End If

         If Me.uloz() = 1 Then
            Return True
         Else
            Return False
         End If

      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
         Return False
      Finally
         SqlConnection.ClearAllPools()
      End Try
   End Function

   Private Function kontrola() As Integer
      Try
         ' The result first counts failed fields. With one required field the count is 0 or 1, and
         ' any count above 0 is mapped to -1.
         kontrola = 0
         If M_Rozne.prazdna(Me.PracPostTextEdit.EditValue) = True Then
            Me.DxErrorProvider1.SetError(Me.PracPostTextEdit, "Zadajte.")
            kontrola = kontrola + 1
         Else
            Me.DxErrorProvider1.SetError(Me.PracPostTextEdit, "")
         End If


         If kontrola > 0 Then
            Return -1
         Else
            Return 1
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
         Return -1
      End Try

   End Function

   Public Function uloz() As Integer
      Try
         Cursor = Cursors.WaitCursor

         ' Validate pushes the value of the editor still being edited into its binding before
         ' EndEdit commits the row, so the last typed change is saved.
         Me.Validate()

         Me.TPracPostyBindingSource.EndEdit()
         ' Update inserts an added row or updates the loaded one, according to its RowState.
         Me.T_PracPostyTableAdapter.Update(Me.SQLDataDS.T_PracPosty)

         ' The key is read again after the write, so that file and worker links use the value the
         ' row holds after the save.
         _KodPracPost = TPracPostyBindingSource.Current("KodPracPost")

         ' From here on, adding files or workers goes straight to the link operations.
         n = 0
         Return 1
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
         Return -1
      Finally
         Cursor = Cursors.Default
      End Try
   End Function


   Private Sub F_PracPost_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      Try
         ' EndEdit runs before HasChanges, so edits still pending in the bound row are counted.
         Me.TPracPostyBindingSource.EndEdit()

         If Me.SQLDataDS.HasChanges() Then
            If DevExpress.XtraEditors.XtraMessageBox.Show("Došlo k zmenám, zmenené údaje budú stratené. Pokračovať?", "Upozornenie", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
               e.Cancel = True
               Exit Sub
            End If
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub





   Private Sub btnPridSubor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPridSubor.Click
      PridatSubPriamo()
   End Sub
   Private Sub PridatSubPriamo()
      If _n = 1 Then 'Novy zoznam, je potrebné najskor ulozit
         If kontrola() = -1 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Chyby zadania, doplnte povinné údaje.", "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
         End If
         If Not uloz() = 1 Then
            Exit Sub
         End If
      End If
      ' This is tested again rather than placed in an Else: a successful uloz has just set _n to
      ' 0, so a new post is saved and receives its file in the same click.
      If _n = 0 Then
         ' A result of 1 means success; any other result leaves the list as it is.
         If M_Subory.PridatKomplSubor(8, F_Main.LoginUser.KodUser, _KodPracPost, Nothing) = 1 Then
            ObnovitSubory()
         End If
      End If
   End Sub

   Public Sub ObnovitSubory()
      ' The handle is kept by position, not by file key, so after a reload the same grid position
      ' is refocused.
      Dim handle As Integer = gwSubory.FocusedRowHandle
      LoadSubory()
      gwSubory.FocusedRowHandle = handle
      gwSubory.OptionsSelection.MultiSelect = False
      gwSubory.OptionsSelection.MultiSelect = True
      gwSubory.Focus()
      gwSubory.SelectRow(gwSubory.FocusedRowHandle)
   End Sub
   Private Sub LoadSubory()
      ' This has no handler of its own; its callers' catch blocks report failures.
      Using SqlConnection1 As New SqlClient.SqlConnection(My.Settings.ConnString)
         Me.SQLDataDS.V_Subory.Clear()
         SqlConnection1.Open()

         Dim da As System.Data.SqlClient.SqlDataAdapter
         da = New System.Data.SqlClient.SqlDataAdapter("SELECT * from V_Subory where KodPracPoz = @KodPracPoz", SqlConnection1)
         da.SelectCommand.Parameters.AddWithValue("@KodPracPoz", _KodPracPost)
         da.Fill(Me.SQLDataDS, "V_Subory")
         SqlConnection1.Close()
      End Using
   End Sub

   Private Sub btnStiahnutSub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStiahnutSub.Click
      StiahSubor()
   End Sub
   Private Sub StiahSubor()
      Try
         If Not M_Rozne.prazdna(gwSubory.GetFocusedRowCellValue(colKodSubor)) Then
            Call M_Subory.UlozAko(gwSubory.GetFocusedRowCellValue(colKodSubor))
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

   Private Sub btnCopyClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyClip.Click
      Try
         If Not M_Rozne.prazdna(gwSubory.GetFocusedRowCellValue(colKodSubor)) Then
            Call M_Subory.UlozDoClipBoardu(gwSubory.GetFocusedRowCellValue(colKodSubor))
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

   Private Sub btnZmazatSub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZmazatSub.Click
      ZmazatSub()
   End Sub
   Private Sub ZmazatSub()
      Try
         If Not M_Rozne.prazdna(gwSubory.GetFocusedRowCellValue(colKodSubor)) Then
            If DevExpress.XtraEditors.XtraMessageBox.Show("Zmazať súbor? Zmazanie je nevratné.", "Upozornenie.", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
               Exit Sub
            End If
            ' With no stored file name, only the T_Subory record is removed. Otherwise the stored
            ' file is removed first.
            If M_Rozne.prazdna(gwSubory.GetFocusedRowCellValue(colNazovSuboru)) Then
               'súbor bol chybný, neškodný
               M_Rozne.DeleteZazn("T_Subory", "KodSubor = " & gwSubory.GetFocusedRowCellValue(colKodSubor), False)
            ElseIf M_Subory.ZmazatSubor(gwSubory.GetFocusedRowCellValue(colKodSubor), False) = 1 Then
               ' The record is deleted only after ZmazatSubor returns 1, so a failed removal keeps
               ' the record pointing at its file.
               M_Rozne.DeleteZazn("T_Subory", "KodSubor = " & gwSubory.GetFocusedRowCellValue(colKodSubor), False)
            Else
               Exit Sub
            End If
            ObnovitSubory()
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub


   Private Sub grSubory_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles grSubory.DragDrop
      Try

         ' A new post has to be validated and saved before files can be attached to its key.
         If _n = 1 Then
            If kontrola() = -1 Then
               DevExpress.XtraEditors.XtraMessageBox.Show("Chyby zadania, doplnte povinné údaje.", "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
               Exit Sub
            End If
            If Not uloz() = 1 Then
               Exit Sub
            End If
         End If

         Dim MyFiles() As String
         ' Each dropped path is passed as a full path. Results per file are not checked, and the
         ' list is refreshed once after the loop.
         MyFiles = e.Data.GetData(DataFormats.FileDrop)
         For Each file As String In MyFiles
            M_Subory.PridatKomplSuborDragDrop(8, F_Main.LoginUser.KodUser, _KodPracPost, System.IO.Path.GetFullPath(file), Nothing)
         Next
         ObnovitSubory()
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

   Private Sub gwSubory_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles gwSubory.DoubleClick
      Try
         ' The screen mouse position is converted to grid coordinates. Only a double click on a
         ' data cell opens the file, not one on the filter row.
         Dim hi As GridHitInfo = gwSubory.CalcHitInfo(grSubory.PointToClient(MousePosition))
         If (hi.InRowCell And Not gwSubory.IsFilterRow(hi.RowHandle)) Then
            OtvSubor()
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub


   Private Sub grSubory_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles grSubory.DragEnter
      Try
         ' Only file drops get the Copy effect. Any other data keeps the default effect, which
         ' does not allow a drop.
         If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

   Private Sub btnOtvSubor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOtvSubor.Click
      OtvSubor()
   End Sub
   'otvori vybraty subor
   Private Sub OtvSubor()
      Try
         If Not M_Rozne.prazdna(gwSubory.GetFocusedRowCellValue(colKodSubor)) Then
            Call M_Subory.OpenSubor(gwSubory.GetFocusedRowCellValue(colKodSubor))
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      Finally
         C_Mem.FlushMemory()
      End Try
   End Sub


   Private Sub btnPridatPrac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPridatPrac.Click
      Try
         ' On a new post, the first click only saves it; a second click opens the user picker.
         If _n = 1 Then 'Novy zoznam, je potrebné najskor ulozit
            If Not UlozKomplet() Then
               Exit Sub
            End If
         Else
            Dim frm As F_Uzivatelia = New F_Uzivatelia
            frm.Prirad = True
            frm.StartPosition = FormStartPosition.CenterParent
            frm.Size = New Drawing.Size(1000, 500)
            frm.ShowDialog()
            ' An empty VybUziv means no user was chosen in the dialog.
            If Not M_Rozne.prazdna(frm.VybUziv) Then
               PridPrac(frm.VybUziv)
            End If
            frm.Dispose()
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try

   End Sub
   Private Function PridPrac(ByVal kprac As Integer) As Boolean
      Try
         ' Any existing link for this user and post stops the insert, so the same pair is never
         ' inserted twice from here.
         Dim kod = M_Rozne.hodn_z_tab_null("T_Uzivatel_PracPosty", "KodUziv", "KodUziv = " & kprac & " and KodPracPoz = " & _KodPracPost)
         If Not M_Rozne.prazdna(kod) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("Tento užívateľ už je do tejto pracovnej pozície zaradený.", "Upozornenie.", MessageBoxButtons.OK)
            Return False
         End If

         Dim vr As Integer
         Using sqlConnection1 As New SqlClient.SqlConnection(My.Settings.ConnString)

            Dim cmd As New SqlClient.SqlCommand


            cmd.Connection = sqlConnection1
            ' ExecuteScalar returns the first column of the first row of the first result set,
            ' which is the SELECT, because the INSERT produces no rows. The result is the KodUziv
            ' just linked.
            cmd.CommandText = "Insert into T_Uzivatel_PracPosty (KodUziv,KodPracPoz) values (@KodUziv,@KodPracPoz);SELECT KodUziv from T_Uzivatel_PracPosty where KodUziv = @KodUziv and KodPracPoz = @KodPracPoz;"

            cmd.Parameters.AddWithValue("@KodUziv", kprac)
            cmd.Parameters.AddWithValue("@KodPracPoz", _KodPracPost)

            sqlConnection1.Open()
            vr = cmd.ExecuteScalar
            sqlConnection1.Close()
         End Using

         ' Passing the new key refocuses the grid on the added worker.
         ObnovitPrac(vr)
         Return True
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
         Return False
      End Try
   End Function
   Private Sub btnZmazPrac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZmazPrac.Click
      Try
         If Not M_Rozne.prazdna(gwUziv.GetFocusedRowCellValue(colKodUziv)) Then
            DelPrac(gwUziv.GetFocusedRowCellValue(colKodUziv))
         End If
      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub
   Private Sub DelPrac(ByVal kprac As Integer)
      Try

         Dim vr = M_Rozne.DeleteZazn("T_Uzivatel_PracPosty", "KodUziv = " & kprac & " and KodPracPoz = " & _KodPracPost, True)
         ' The list is refreshed only when DeleteZazn returns a non-empty count above 0. Nothing
         ' is passed so that focus stays at the same position.
         If Not M_Rozne.prazdna(vr) AndAlso vr > 0 Then
            ObnovitPrac(Nothing)
         End If

      Catch ex As Exception
         M_Rozne.zobr_chybu(Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & vbCrLf & ex.ToString)
      End Try
   End Sub

End Class
