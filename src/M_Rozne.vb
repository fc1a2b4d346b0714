Imports System.Data.SqlClient

''' <summary>
''' Rôzne pomocné funkcie programu.
''' </summary>
Public Module M_Rozne

    ''' <summary>
    ''' True pre Nothing, DBNull a prázdny alebo iba z medzier zložený text.
    ''' </summary>
    Public Function prazdna(ByVal hodnota As Object) As Boolean
        Return hodnota Is Nothing OrElse IsDBNull(hodnota) OrElse Convert.ToString(hodnota).Trim() = ""
    End Function

    Public Sub zobr_chybu(ByVal text As String)
        DevExpress.XtraEditors.XtraMessageBox.Show(text, "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Aktuálny čas databázového servera.
    ''' </summary>
    Public Function DateTimeServer() As DateTime
        Using conn As New SqlConnection(My.Settings.ConnString)
            conn.Open()
            Return CDate(New SqlCommand("SELECT GETDATE()", conn).ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Zmaže záznamy tabuľky podľa podmienky; s opytat sa najprv spýta (Nie vráti 0). Vráti počet zmazaných záznamov.
    ''' </summary>
    Public Function DeleteZazn(ByVal tabulka As String, ByVal podmienka As String, ByVal opytat As Boolean) As Integer
        If opytat AndAlso DevExpress.XtraEditors.XtraMessageBox.Show("Zmazať záznam?", "Upozornenie", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return 0
        End If
        Using conn As New SqlConnection(My.Settings.ConnString)
            conn.Open()
            Return New SqlCommand("DELETE FROM " & tabulka & " WHERE " & podmienka, conn).ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Prvá hodnota stĺpca z tabuľky podľa podmienky; Nothing, keď záznam nie je alebo je hodnota NULL.
    ''' </summary>
    Public Function hodn_z_tab_null(ByVal tabulka As String, ByVal stlpec As String, ByVal podmienka As String) As Object
        Using conn As New SqlConnection(My.Settings.ConnString)
            conn.Open()
            Dim hodnota = New SqlCommand("SELECT " & stlpec & " FROM " & tabulka & " WHERE " & podmienka, conn).ExecuteScalar()
            Return If(IsDBNull(hodnota), Nothing, hodnota)
        End Using
    End Function

End Module
