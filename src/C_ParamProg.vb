Imports System.Data.SqlClient

''' <summary>
''' Číselníky programu načítané pri štarte (divízie, oddelenia, pracovné posty).
''' </summary>
Public Class C_ParamProg
    Public ReadOnly Property Divizie As DataTable = NacitajTabulku("SELECT KodDiv, NazovDivizia FROM T_Divizie ORDER BY NazovDivizia")
    Public ReadOnly Property Oddelenia As DataTable = NacitajTabulku("SELECT KodOdd, NazovOdd, KodDiv FROM T_Oddelenia ORDER BY NazovOdd")
    Public ReadOnly Property PracPosty As New DataTable

    Public Sub New()
        LoadPracPosty()
    End Sub

    ''' <summary>
    ''' Znovu načíta posty do tej istej tabuľky, takže ich vidia aj už otvorené výbery.
    ''' </summary>
    Public Sub LoadPracPosty()
        PracPosty.Clear()
        Using da As New SqlDataAdapter("SELECT KodPracPost, PracPost FROM T_PracPosty ORDER BY PracPost", My.Settings.ConnString)
            da.Fill(PracPosty)
        End Using
    End Sub

    Public Shared Function NacitajTabulku(sql As String) As DataTable
        Dim tabulka As New DataTable
        Using da As New SqlDataAdapter(sql, My.Settings.ConnString)
            da.Fill(tabulka)
        End Using
        Return tabulka
    End Function
End Class
