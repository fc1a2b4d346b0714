Imports System.Data.SqlClient
Imports System.IO

''' <summary>
''' Súbory priložené k záznamom. Ukladajú sa pod priečinok nastavenia SuboryAdresar do podpriečinka modul\kód,
''' záznam o nich je v T_Subory (Cesta je priečinok relatívne k SuboryAdresar).
''' </summary>
Public Module M_Subory

    ''' <summary>
    ''' A relative SuboryAdresar resolves under the program folder. An absolute one replaces that
    ''' folder, because Path.Combine drops the earlier parts when a later part is rooted.
    ''' </summary>
    Private Function Adresar() As String
        Return Path.Combine(Application.StartupPath, My.Settings.SuboryAdresar)
    End Function

    ''' <summary>
    ''' Vyberie súbory v dialógu a uloží ich. 1 = pridaný súbor, 0 = zrušené, -1 = chyba.
    ''' </summary>
    Public Function PridatKomplSubor(ByVal kodModul As Integer, ByVal kodUser As Integer, ByVal kod As Object, ByVal kodTypSubor As Object) As Integer
        Using dialog As New OpenFileDialog With {.Multiselect = True, .Title = "Pridať súbor"}
            If dialog.ShowDialog() <> DialogResult.OK Then Return 0
            ' The result starts at -1 and becomes 1 if any file was stored. Three files with one
            ' failure give 1; all three failing give -1. Each failure has already shown its own
            ' error message.
            Dim vysledok = -1
            For Each subor In dialog.FileNames
                If PridatKomplSuborDragDrop(kodModul, kodUser, kod, subor, kodTypSubor) = 1 Then vysledok = 1
            Next
            Return vysledok
        End Using
    End Function

    ''' <summary>
    ''' Skopíruje súbor do SuboryAdresar\modul\kód (pri zhode mien pod voľným menom) a zapíše ho do T_Subory. 1 / -1.
    ''' </summary>
    Public Function PridatKomplSuborDragDrop(ByVal kodModul As Integer, ByVal kodUser As Integer, ByVal kod As Object, ByVal cesta As String, ByVal kodTypSubor As Object) As Integer
        Try
            ' For example, module 8 and key 12 give 8\12. This relative folder is what goes into
            ' Cesta.
            Dim relativna = Path.Combine(CStr(kodModul), CStr(kod))
            Dim ciel = Path.Combine(Adresar(), relativna)
            Directory.CreateDirectory(ciel)
            Dim nazov = Path.GetFileName(cesta)
            Dim i = 1
            ' On a name clash the counter starts at 1 on each call: with a.pdf present the file is
            ' stored as a (1).pdf, then a (2).pdf, and so on.
            While File.Exists(Path.Combine(ciel, nazov))
                nazov = Path.GetFileNameWithoutExtension(cesta) & " (" & i & ")" & Path.GetExtension(cesta)
                i += 1
            End While
            ' The copy is made before the insert. If the insert then fails, the copied file stays
            ' in the folder and -1 is returned.
            File.Copy(cesta, Path.Combine(ciel, nazov))

            Using conn As New SqlConnection(My.Settings.ConnString)
                Dim cmd As New SqlCommand("INSERT INTO T_Subory (KodModul, KodPracPoz, KodTypSubor, Cesta, NazovSuboru, Vyt, DatVyt) VALUES (@KodModul, @KodPracPoz, @KodTypSubor, @Cesta, @NazovSuboru, @Vyt, GETDATE())", conn)
                cmd.Parameters.AddWithValue("@KodModul", kodModul)
                ' Modul 8 sú pracovné posty.
                cmd.Parameters.AddWithValue("@KodPracPoz", If(kodModul = 8, kod, DBNull.Value))
                ' With two arguments, If gives DBNull when kodTypSubor is Nothing.
                cmd.Parameters.AddWithValue("@KodTypSubor", If(kodTypSubor, DBNull.Value))
                cmd.Parameters.AddWithValue("@Cesta", relativna)
                cmd.Parameters.AddWithValue("@NazovSuboru", nazov)
                ' Vyt is the user key supplied by the caller, while DatVyt is taken from the
                ' server clock by GETDATE.
                cmd.Parameters.AddWithValue("@Vyt", kodUser)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
            Return 1
        Catch ex As Exception
            zobr_chybu("Pridanie súboru " & cesta & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Úplná cesta k uloženému súboru a jeho názov.
    ''' </summary>
    Private Function CestaSuboru(ByVal kodSubor As Object, ByRef nazov As String) As String
        Using conn As New SqlConnection(My.Settings.ConnString)
            Dim cmd As New SqlCommand("SELECT Cesta, NazovSuboru FROM T_Subory WHERE KodSubor = @KodSubor", conn)
            cmd.Parameters.AddWithValue("@KodSubor", kodSubor)
            conn.Open()
            Using rd = cmd.ExecuteReader()
                ' The ordinals follow the SELECT, 0 for Cesta and 1 for NazovSuboru. The full path
                ' is SuboryAdresar, then Cesta, then the name, for example <SuboryAdresar>\8\12\a
                ' (1).pdf.
                rd.Read()
                nazov = rd.GetString(1)
                Return Path.Combine(Adresar(), rd.GetString(0), nazov)
            End Using
        End Using
    End Function

    Public Sub OpenSubor(ByVal kodSubor As Object)
        ' The name output is discarded. UseShellExecute opens the file in the program associated
        ' with its type, which .NET Core does not do by default.
        Process.Start(New ProcessStartInfo(CestaSuboru(kodSubor, "")) With {.UseShellExecute = True})
    End Sub

    Public Sub UlozAko(ByVal kodSubor As Object)
        Dim nazov As String = ""
        Dim zdroj = CestaSuboru(kodSubor, nazov)
        ' The dialog proposes the stored name, which may carry a " (n)" suffix.
        Using dialog As New SaveFileDialog With {.FileName = nazov}
            ' Overwrite is allowed because SaveFileDialog has already asked about replacing an
            ' existing file, since its OverwritePrompt is True by default.
            If dialog.ShowDialog() = DialogResult.OK Then File.Copy(zdroj, dialog.FileName, True)
        End Using
    End Sub

    Public Sub UlozDoClipBoardu(ByVal kodSubor As Object)
        Dim zoznam As New Specialized.StringCollection
        zoznam.Add(CestaSuboru(kodSubor, ""))
        ' Putting the path on the clipboard as a file drop list lets a paste in Explorer copy the
        ' stored file.
        Clipboard.SetFileDropList(zoznam)
    End Sub

    ''' <summary>
    ''' Zmaže uložený súbor. 1 = súbor už nie je, -1 = nepodarilo sa ho zmazať, 0 = zrušené. Záznam zmaže volajúci.
    ''' </summary>
    Public Function ZmazatSubor(ByVal kodSubor As Object, ByVal opytat As Boolean) As Integer
        Try
            If opytat AndAlso DevExpress.XtraEditors.XtraMessageBox.Show("Zmazať súbor?", "Upozornenie", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Return 0
            End If
            ' File.Delete does not throw for a file already missing from an existing folder, so
            ' that case also returns 1.
            File.Delete(CestaSuboru(kodSubor, ""))
            Return 1
        Catch ex As Exception
            zobr_chybu("Zmazanie súboru" & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

End Module
