Imports System.Data.SqlClient

''' <summary>
''' Dataset formulára pracovného postu: tabuľky a ich stĺpce, na ktoré sa viažu ovládacie prvky a mriežky.
''' </summary>
Partial Public Class SQLDataDS
    Inherits DataSet

    ''' <summary>
    ''' This list sets the column order for the adapter's INSERT and UPDATE. KodPracPost is left out
    ''' because the database assigns it and it is used only in the WHERE clauses.
    ''' </summary>
    Friend Shared ReadOnly StlpcePostu As String() = {"PracPost", "KodOdd", "KodDiv", "NadrPost", "Ucel", "PozNaPracPost", "Cinnosti", "TechnPostup", "Pravomoci", "Zodpovednost", "KomLinie", "Vyt", "DatVyt"}

    Public Sub New()
        DataSetName = "SQLDataDS"
        ' Each string lists space-separated column names for one type, in the order integers,
        ' texts, dates and, optionally, booleans.
        Dim post = Tabulka("T_PracPosty", "KodPracPost KodOdd KodDiv NadrPost Vyt", "PracPost Ucel PozNaPracPost Cinnosti TechnPostup Pravomoci Zodpovednost KomLinie", "DatVyt")
        ' Nový riadok dostane dočasný záporný kľúč, skutočný mu dá databáza pri uložení.
        With post.Columns("KodPracPost")
            .AutoIncrement = True
            ' New rows get the keys -1, -2, -3 and so on, so they never collide with positive
            ' database keys.
            .AutoIncrementSeed = -1
            .AutoIncrementStep = -1
        End With
        ' The primary key lets rows be found by key, and the INSERT's returned row then updates
        ' that key in place.
        post.PrimaryKey = {post.Columns("KodPracPost")}
        ' The empty date list adds no columns, and Aktiv is the only boolean column in the
        ' dataset.
        Tabulka("V_Uzivatelia", "KodUziv", "Login Meno Inicialy", "", "Aktiv")
        Tabulka("V_Subory", "KodSubor KodModul KodPracPoz KodZmluvy KodSprievDok KodON KodTypSubor Vyt", "Popis Cesta NazovSuboru VytMeno VytINI ModulSkratka Modul CisloZmluvy SlangNazov NazovStavba AdresaStavby Objednavatel TypSubSkratka TypSub", "DatVyt")
        Tabulka("V_PracPosty", "KodPracPost KodOdd KodDiv NadrPost Vyt", "PracPost Ucel PozNaPracPost Cinnosti TechnPostup Pravomoci Zodpovednost KomLinie NazovDivizia NazovOdd", "DatVyt")
    End Sub

    ''' <summary>
    ''' Column order follows the types, not the database. An empty list adds nothing because
    ''' RemoveEmptyEntries drops it, and a name repeated in one table makes Columns.Add throw.
    ''' </summary>
    Private Function Tabulka(nazov As String, cele As String, texty As String, datumy As String, Optional logicke As String = "") As DataTable
        Dim t = Tables.Add(nazov)
        For Each typ In {New KeyValuePair(Of String, Type)(cele, GetType(Integer)), New KeyValuePair(Of String, Type)(texty, GetType(String)),
                         New KeyValuePair(Of String, Type)(datumy, GetType(DateTime)), New KeyValuePair(Of String, Type)(logicke, GetType(Boolean))}
            For Each stlpec In typ.Key.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                t.Columns.Add(stlpec, typ.Value)
            Next
        Next
        Return t
    End Function

    ''' <summary>
    ''' These accessors look tables up by name; all four are created in the constructor.
    ''' </summary>
    Public ReadOnly Property T_PracPosty As DataTable
        Get
            Return Tables("T_PracPosty")
        End Get
    End Property

    Public ReadOnly Property V_Uzivatelia As DataTable
        Get
            Return Tables("V_Uzivatelia")
        End Get
    End Property

    Public ReadOnly Property V_Subory As DataTable
        Get
            Return Tables("V_Subory")
        End Get
    End Property

    Public ReadOnly Property V_PracPosty As DataTable
        Get
            Return Tables("V_PracPosty")
        End Get
    End Property
End Class

Namespace SQLDataDSTableAdapters

    ''' <summary>
    ''' Ukladá zmeny tabuľky T_PracPosty. INSERT vráti uložený riadok, takže nový riadok má po Update skutočný kľúč.
    ''' </summary>
    Public Class T_PracPostyTableAdapter
        Inherits System.ComponentModel.Component

        Public Property ClearBeforeFill As Boolean = True

        Public Function Update(table As DataTable) As Integer
            ' One list drives the INSERT columns, the VALUES parameters and the SET clause, so a
            ' column added to StlpcePostu goes into all three.
            Dim stlpce = SQLDataDS.StlpcePostu
            Using conn As New SqlConnection(My.Settings.ConnString)
                Using da As New SqlDataAdapter()
                    ' Joining with ", @" after a leading "@" gives "@PracPost, @KodOdd, …".
                    ' SCOPE_IDENTITY selects the row just inserted. Under the InsertCommand's
                    ' default UpdatedRowSource of Both, that row's values are copied into the
                    ' DataRow, replacing the temporary -1.
                    da.InsertCommand = Prikaz("INSERT INTO T_PracPosty (" & String.Join(", ", stlpce) & ") VALUES (@" & String.Join(", @", stlpce) & "); SELECT * FROM T_PracPosty WHERE KodPracPost = SCOPE_IDENTITY()", conn, stlpce)
                    ' The WHERE clause uses the row's original key.
                    da.UpdateCommand = Prikaz("UPDATE T_PracPosty SET " & String.Join(", ", stlpce.Select(Function(s) s & " = @" & s)) & " WHERE KodPracPost = @Original_KodPracPost", conn, stlpce, True)
                    ' The empty array means the only parameter is the original key.
                    da.DeleteCommand = Prikaz("DELETE FROM T_PracPosty WHERE KodPracPost = @Original_KodPracPost", conn, {}, True)
                    ' The adapter opens and closes the connection itself and runs the insert,
                    ' update or delete for each row by its RowState. It returns the number of rows
                    ' affected and accepts the changes of the rows it saved.
                    Return da.Update(table)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Each parameter takes its value from the same-named column of the row being saved.
        ''' </summary>
        Private Shared Function Prikaz(sql As String, conn As SqlConnection, stlpce As String(), Optional podlaKluca As Boolean = False) As SqlCommand
            Dim cmd As New SqlCommand(sql, conn)
            For Each stlpec In stlpce
                cmd.Parameters.Add(New SqlParameter With {.ParameterName = "@" & stlpec, .SourceColumn = stlpec})
            Next
            ' The Original version is needed for deleted rows, whose Current values cannot be
            ' read.
            If podlaKluca Then cmd.Parameters.Add(New SqlParameter With {.ParameterName = "@Original_KodPracPost", .SourceColumn = "KodPracPost", .SourceVersion = DataRowVersion.Original})
            Return cmd
        End Function
    End Class

    Public Class V_PracPostyTableAdapter
        Inherits System.ComponentModel.Component

        Public Property ClearBeforeFill As Boolean = True

        ''' <summary>
        ''' Posty, ktorých nadriadený je nadrPost.
        ''' </summary>
        Public Function FillByNadrPost(table As DataTable, nadrPost As Object) As Integer
            ' With the default True, the table holds only this superior's posts after the fill.
            If ClearBeforeFill Then table.Clear()
            Using da As New SqlDataAdapter("SELECT * FROM V_PracPosty WHERE NadrPost = @NadrPost", My.Settings.ConnString)
                ' A DBNull superior matches no row, because = NULL is not true under SQL Server's
                ' default ANSI_NULLS setting.
                da.SelectCommand.Parameters.AddWithValue("@NadrPost", nadrPost)
                Return da.Fill(table)
            End Using
        End Function
    End Class

End Namespace
