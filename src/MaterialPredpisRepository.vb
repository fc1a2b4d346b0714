' Loads, validates and saves a contract's material specification, which is one header row with a
' state and a row version plus an ordered list of item rows. Nacitaj reads the header and the
' items and returns an editable DataTable. It hands back the state and version through ByRef
' parameters. Uloz takes that table, state and version, runs OverPolozky first, and then writes
' the header with a version check. It then applies each changed item, all in one transaction, so
' any failure leaves nothing saved.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic

Public Class MaterialPredpisRepository

    ''' <summary>
    ''' If no header row exists for kod, stav comes back as "Rozpracovaný" and verzia as Nothing. A
    ''' Nothing verzia is what makes Uloz insert the header instead of updating it.
    ''' </summary>
    Public Shared Function Nacitaj(ByVal connectionString As String, ByVal kod As Integer, ByRef stav As String, ByRef verzia As Byte()) As DataTable
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Both reads share one serializable transaction, so the version handed back belongs to
            ' the same state as the items returned.
            Using tran = conn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd = New SqlCommand("SELECT Stav, Verzia FROM dbo.T_Zmluvy_MaterialPredpis WHERE KodZmluva=@kod", conn, tran)
                    cmd.Parameters.Add("@kod", SqlDbType.Int).Value = kod
                    Using rd = cmd.ExecuteReader()
                        stav = "Rozpracovaný"
                        verzia = Nothing
                        If rd.Read Then
                            stav = rd.GetString(0)
                            ' The version bytes are later sent unchanged as a Timestamp parameter
                            ' and compared in Uloz's header UPDATE.
                            verzia = DirectCast(rd(1), Byte())
                        End If
                    End Using
                End Using
                Dim table = New DataTable
                Using cmd = New SqlCommand("SELECT Id, Poradie, Typ, Nazov, Oznacenie, Specifikacia, Mnozstvo, MJ, Poznamka FROM dbo.T_Zmluvy_MaterialPolozky WHERE KodZmluva=@kod ORDER BY Poradie, Id", conn, tran)
                    cmd.Parameters.Add("@kod", SqlDbType.Int).Value = kod
                    Using adp = New SqlDataAdapter(cmd)
                        adp.Fill(table)
                    End Using
                End Using
                ' Only the read is transactional. The column settings below affect just the
                ' in-memory table.
                tran.Commit()
                ' Rows added in the grid have no Id yet. Uloz inserts them without sending an Id.
                table.Columns("Id").AllowDBNull = True
                ' These defaults let a new row start as "Materiál", quantity 1, unit "ks". Such a
                ' row passes OverPolozky once a name is typed.
                For Each col In {"Oznacenie", "Specifikacia", "Poznamka"}
                    table.Columns(col).DefaultValue = ""
                Next
                table.Columns("Typ").DefaultValue = "Materiál"
                table.Columns("MJ").DefaultValue = "ks"
                table.Columns("Mnozstvo").DefaultValue = 1D
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Throws ArgumentException at the first invalid row. Deleted rows are neither checked nor
    ''' counted.
    ''' </summary>
    Public Shared Sub OverPolozky(ByVal table As DataTable, ByVal stav As String)
        Dim pouzitePoradia As New HashSet(Of Integer)
        Dim pocet = 0
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            pocet += 1
            Dim poradie As Integer
            ' HashSet.Add returns False for a repeat, so a second row with Poradie 3 fails here.
            ' Because AndAlso short-circuits, a zero or negative value is never added to the set.
            If Not (Integer.TryParse(Convert.ToString(row("Poradie")), poradie) AndAlso poradie > 0 AndAlso pouzitePoradia.Add(poradie)) Then
                Throw New ArgumentException("Každá položka musí mať kladné a jedinečné poradie.")
            End If
            If Not (Convert.ToString(row("Typ")) = "Materiál" OrElse Convert.ToString(row("Typ")) = "Príslušenstvo") Then
                Throw New ArgumentException("Vyberte typ Materiál alebo Príslušenstvo.")
            End If
            For Each column In {"Nazov", "MJ"}
                If String.IsNullOrWhiteSpace(Convert.ToString(row(column))) Then Throw New ArgumentException("Vyplňte názov a mernú jednotku každej položky.")
            Next
            Dim mnozstvo As Decimal
            ' The value must already have at most four decimals: 1.2345 passes, but 1.23456 rounds
            ' to 1.2346, differs from itself, and is rejected. The bound below 10^14 leaves 14
            ' integer digits, which fits the Decimal(18,4) parameter in Uloz.
            If Not (Decimal.TryParse(Convert.ToString(row("Mnozstvo")), mnozstvo) AndAlso mnozstvo > 0 AndAlso mnozstvo < 100000000000000D AndAlso mnozstvo = Decimal.Round(mnozstvo, 4)) Then
                Throw New ArgumentException("Množstvo musí byť kladné číslo s najviac štyrmi desatinnými miestami.")
            End If
            ' These limits match the NVarChar sizes that Uloz uses for the same columns.
            Dim columns = {"Nazov", "Oznacenie", "Specifikacia", "MJ", "Poznamka"}
            Dim lengths = {250, 100, 1000, 20, 2000}
            For i = 0 To columns.Length - 1
                If Convert.ToString(row(columns(i))).Length > lengths(i) Then Throw New ArgumentException("Príliš dlhý údaj v položke " & poradie & ": " & columns(i))
            Next
        Next
        ' The state is checked only after all rows, so a row error is reported first.
        If Not (stav = "Rozpracovaný" OrElse stav = "Schválený") Then Throw New ArgumentException("Neplatný stav predpisu.")
        If stav = "Schválený" AndAlso pocet = 0 Then Throw New ArgumentException("Prázdny predpis nemožno schváliť.")
    End Sub

    Public Shared Sub Uloz(ByVal connectionString As String, ByVal kod As Integer, ByVal table As DataTable, ByVal stav As String, ByVal verzia As Byte())
        ' Validation happens before any connection is opened.
        OverPolozky(table, stav)
        Using conn As New SqlConnection(connectionString)
            conn.Open()
            Using tran = conn.BeginTransaction(IsolationLevel.Serializable)
                Dim command As String
                ' With no version, the header is inserted only if it is still absent. UPDLOCK and
                ' HOLDLOCK keep a parallel insert out until commit. With a version, the UPDATE
                ' matches only while Verzia is unchanged since Nacitaj.
                If verzia Is Nothing Then
                    command = "INSERT dbo.T_Zmluvy_MaterialPredpis(KodZmluva,Stav) SELECT @kod,@stav WHERE NOT EXISTS (SELECT 1 FROM dbo.T_Zmluvy_MaterialPredpis WITH (UPDLOCK,HOLDLOCK) WHERE KodZmluva=@kod)"
                Else
                    command = "UPDATE dbo.T_Zmluvy_MaterialPredpis SET Stav=@stav,Zmenene=SYSDATETIME() WHERE KodZmluva=@kod AND Verzia=@verzia"
                End If
                Using cmd = New SqlCommand(command, conn,
                         tran)
                    cmd.Parameters.Add("@kod", SqlDbType.Int).Value = kod
                    cmd.Parameters.Add("@stav", SqlDbType.NVarChar, 20).Value = stav
                    If verzia IsNot Nothing Then cmd.Parameters.Add("@verzia", SqlDbType.Timestamp, 8).Value = verzia
                    ' If another user created or changed the header, zero rows are affected. The
                    ' exception leaves the Using block without Commit, so the transaction rolls
                    ' back.
                    If Not cmd.ExecuteNonQuery = 1 Then Throw New DBConcurrencyException("Predpis medzitým zmenil iný používateľ. Zatvorte okno a znovu ho otvorte; vaše údaje neboli uložené.")
                End Using
                For Each row As DataRow In table.Rows
                    If row.RowState = DataRowState.Unchanged Then Continue For
                    If row.RowState = DataRowState.Deleted Then
                        Using cmd = New SqlCommand("DELETE dbo.T_Zmluvy_MaterialPolozky WHERE Id=@id AND KodZmluva=@kod",
                         conn, tran)
                            ' A deleted row's current values cannot be read, so its Id comes from
                            ' the Original version.
                            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = row("Id", DataRowVersion.Original)
                            cmd.Parameters.Add("@kod", SqlDbType.Int).Value = kod
                            If Not cmd.ExecuteNonQuery = 1 Then Throw New DBConcurrencyException("Položka už neexistuje.")
                        End Using
                    Else
                        Dim setStatement As String = "Poradie=@Poradie,Typ=@Typ,Nazov=@Nazov,Oznacenie=@Oznacenie,Specifikacia=@Specifikacia,Mnozstvo=@Mnozstvo,MJ=@MJ,Poznamka=@Poznamka"
                        command = "UPDATE dbo.T_Zmluvy_MaterialPolozky SET " & setStatement & " WHERE Id=@id AND KodZmluva=@kod"
                        ' Added rows use INSERT and leave Id to the database. Modified rows are
                        ' matched by both Id and KodZmluva, so an item of another contract is
                        ' never touched.
                        If row.RowState = DataRowState.Added Then command = "INSERT dbo.T_Zmluvy_MaterialPolozky(KodZmluva,Poradie,Typ,Nazov,Oznacenie,Specifikacia,Mnozstvo,MJ,Poznamka) VALUES(@kod,@Poradie,@Typ,@Nazov,@Oznacenie,@Specifikacia,@Mnozstvo,@MJ,@Poznamka)"
                        Using cmd = New SqlCommand(command, conn, tran)
                            cmd.Parameters.Add("@kod", SqlDbType.Int).Value = kod
                            If Not row.RowState = DataRowState.Added Then cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = row("Id")
                            cmd.Parameters.Add("@Poradie", SqlDbType.Int).Value = row("Poradie")
                            Dim columns = {"Typ", "Nazov", "Oznacenie", "Specifikacia", "MJ", "Poznamka"}
                            Dim lengths = {20, 250, 100, 1000, 20, 2000}
                            For i = 0 To columns.Length - 1
                                ' Text is trimmed here, after OverPolozky measured the untrimmed
                                ' length.
                                cmd.Parameters.Add("@" & columns(i), SqlDbType.NVarChar, lengths(i)).Value = Convert.ToString(row(columns(i))).Trim()
                            Next
                            Dim param = cmd.Parameters.Add("@Mnozstvo", SqlDbType.Decimal)
                            param.Precision = 18
                            param.Scale = 4
                            param.Value = row("Mnozstvo")
                            ' Zero affected rows means the item was removed meanwhile. The
                            ' exception aborts the whole save, including the header change.
                            If Not cmd.ExecuteNonQuery = 1 Then Throw New DBConcurrencyException("Položka už neexistuje.")
                        End Using
                    End If
                Next
                ' Commit is reached only after the header and every changed item each affected
                ' exactly one row. The DataTable's row states are left as they were.
                tran.Commit()
            End Using
        End Using
    End Sub

End Class
