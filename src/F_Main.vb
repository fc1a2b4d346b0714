Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Hlavné okno programu: prihlási používateľa, načíta číselníky a zoznam zmlúv.
''' </summary>
Public Class F_Main
    Inherits Form

    ''' <summary>
    ''' Shared so code outside this form can reach the logged-in user without a reference to the
    ''' form. It is set only in F_Main_Load, and it stays Nothing when the login fails.
    ''' </summary>
    Public Shared Property LoginUser As C_LoginUser
    ''' <summary>
    ''' Shared like LoginUser. It is created only after the login query has found an active user, so
    ''' the code tables are never loaded for an unknown account.
    ''' </summary>
    Public Shared Property ParamProg As C_ParamProg

    Private ReadOnly zmluvy As New DataGridView()

    Public Sub New()
        Name = "F_Main"
        Text = "Kusto"
        Size = New Size(1100, 600)
        StartPosition = FormStartPosition.CenterScreen
        zmluvy.Dock = DockStyle.Fill
        zmluvy.ReadOnly = True
        zmluvy.AllowUserToAddRows = False
        zmluvy.AllowUserToDeleteRows = False
        zmluvy.MultiSelect = False
        zmluvy.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        zmluvy.RowHeadersVisible = False
        Dim tlacidla = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 42, .Padding = New Padding(4)}
        ' Each pair maps a button caption to its Click handler. The first two lambdas create a new
        ' modeless window owned by this form on every click, so repeated clicks open several
        ' windows.
        For Each tlacidlo In {New KeyValuePair(Of String, EventHandler)("Pracovné posty", Sub() Call New F_PracPosty().Show(Me)),
                              New KeyValuePair(Of String, EventHandler)("Organizačná štruktúra", Sub() Call New F_OrgStrukt().Show(Me)),
                              New KeyValuePair(Of String, EventHandler)("Predpis materiálu", AddressOf PredpisMaterialu),
                              New KeyValuePair(Of String, EventHandler)("Tlač dokumentov", AddressOf TlacDokumentov),
                              New KeyValuePair(Of String, EventHandler)("E-mail", AddressOf Email)}
            Dim b = New Button With {.Text = tlacidlo.Key, .AutoSize = True, .Height = 30}
            AddHandler b.Click, tlacidlo.Value
            tlacidla.Controls.Add(b)
        Next
        ' The grid is added before the button panel, which puts it on top of the z-order so it is
        ' docked last. Fill then takes only the space left below the Top panel; in the reverse
        ' order the grid would run under the buttons.
        Controls.Add(zmluvy)
        Controls.Add(tlacidla)
    End Sub

    ''' <summary>
    ''' Prihlási platného používateľa s loginom účtu operačného systému; neznámy účet program ukončí.
    ''' </summary>
    Private Sub F_Main_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Any exception here is shown and the window is closed. That includes a failed connection,
        ' a NULL name, or a failing code-table load in the C_ParamProg constructor.
        Try
            Using conn As New SqlConnection(My.Settings.ConnString)
                Dim cmd As New SqlCommand("SELECT KodUziv, Meno FROM T_Uzivatelia WHERE Login = @Login AND Aktiv = 1", conn)
                ' The account is matched only by the operating-system user name, with no password,
                ' and the row must also have Aktiv = 1.
                cmd.Parameters.AddWithValue("@Login", Environment.UserName)
                conn.Open()
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then
                        MessageBox.Show("Používateľ " & Environment.UserName & " nie je platným používateľom programu.", "Prihlásenie", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                        ' The Return after Close skips setting LoginUser, ParamProg and the
                        ' contract list, so none of them is filled for an unknown account.
                        Close()
                        Return
                    End If
                    ' Only the first returned row is used. The ordinals 0 and 1 follow the SELECT
                    ' order, KodUziv then Meno, and GetString throws on a NULL name, which sends
                    ' control to the Catch.
                    LoginUser = New C_LoginUser With {.KodUser = rd.GetInt32(0), .Meno = rd.GetString(1)}
                End Using
            End Using
            ParamProg = New C_ParamProg()
            Text = "Kusto – " & LoginUser.Meno
            ' The contract list is loaded through the shared loader rather than ParamProg. It is a
            ' separate table read once here, and nothing in this form reloads it.
            zmluvy.DataSource = C_ParamProg.NacitajTabulku("SELECT * FROM T_Zmluvy ORDER BY CisloZmluvy")
        Catch ex As Exception
            zobr_chybu("Štart programu" & vbCrLf & vbCrLf & ex.Message)
            Close()
        End Try
    End Sub

    Private Function Zmluva() As DataRow
        ' CurrentRow is Nothing when the grid is empty. The ?. operator and TryCast turn that into
        ' Nothing, the hint is shown, and Nothing is returned, so callers need only the Nothing
        ' check.
        Dim riadok = TryCast(zmluvy.CurrentRow?.DataBoundItem, DataRowView)
        If riadok Is Nothing Then MessageBox.Show(Me, "Vyberte zmluvu.", "Kusto", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return riadok?.Row
    End Function

    Private Sub PredpisMaterialu(sender As Object, e As EventArgs)
        Dim riadok = Zmluva()
        If riadok Is Nothing Then Return
        Using okno = New Form With {.Text = "Predpis materiálu – " & CStr(riadok("CisloZmluvy")), .Size = New Size(1220, 640), .StartPosition = FormStartPosition.CenterParent}
            Dim predpis = New MaterialPredpisControl With {.Dock = DockStyle.Fill}
            okno.Controls.Add(predpis)
            ' Closing is cancelled while predpis.MoznoZahoditZmeny returns False, so the dialog
            ' stays open until that check passes.
            AddHandler okno.FormClosing, Sub(s, args) args.Cancel = Not predpis.MoznoZahoditZmeny()
            ' The control is loaded after the closing handler is attached and before ShowDialog,
            ' using the contract key from the selected row.
            predpis.Nacitaj(CInt(riadok("KodZmluvy")), True)
            okno.ShowDialog(Me)
        End Using
    End Sub

    Private Sub TlacDokumentov(sender As Object, e As EventArgs)
        Dim riadok = Zmluva()
        If riadok Is Nothing Then Return
        Try
            ' Documents are looked up in a Dokumenty folder under the program folder. Errors from
            ' creating or showing the window are caught below.
            Using okno = New F_WordDokument(riadok, Path.Combine(Application.StartupPath, "Dokumenty"))
                okno.ShowDialog(Me)
            End Using
        Catch ex As Exception
            zobr_chybu("Tlač dokumentov" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Otvorí e-mail kontaktnej osobe objednávateľa s prílohami vybranými v dialógu.
    ''' </summary>
    Private Sub Email(sender As Object, e As EventArgs)
        Dim riadok = Zmluva()
        If riadok Is Nothing Then Return
        Try
            ' Both values are read from the selected row through WordDokumentGenerator.Hodnota.
            ' For example, contract number 105 gives the subject "Zmluva 105".
            Dim data = New EmailData With {.ToAddress = WordDokumentGenerator.Hodnota(riadok, "KontOsobaObjEmail"), .Subject = "Zmluva " & WordDokumentGenerator.Hodnota(riadok, "CisloZmluvy")}
            Using dialog = New OpenFileDialog With {.Multiselect = True, .Title = "Prílohy e-mailu"}
                ' Cancelling the file dialog does not cancel the e-mail; it is still created, only
                ' without attachments.
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    For Each subor In dialog.FileNames
                        data.Attachments.Add(New EmailAttachment With {.FilePath = subor})
                    Next
                End If
            End Using
            ' Call is needed because a Visual Basic statement cannot begin with New.
            Call New EmailBuilderOutlook().CreateEmail(data)
        Catch ex As Exception
            zobr_chybu("E-mail" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

End Class
