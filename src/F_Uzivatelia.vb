''' <summary>
''' Zoznam užívateľov; s Prirad = True sa užívateľ vyberá (VybUziv) tlačidlom Priradiť alebo dvojklikom.
''' </summary>
Public Class F_Uzivatelia
    Inherits Form

    Private ReadOnly zoznam As New DataGridView()
    Private ReadOnly priradit As New Button With {.Text = "Priradiť", .AutoSize = True}

    ''' <summary>
    ''' This must be set before the form is shown. Load copies it to the button's visibility once,
    ''' while Vyber checks it on every call.
    ''' </summary>
    Public Property Prirad As Boolean
    ''' <summary>
    ''' KodUziv vybraného užívateľa; Nothing, keď sa okno zavrelo bez výberu.
    ''' </summary>
    Public Property VybUziv As Object

    Public Sub New()
        Text = "Užívatelia"
        zoznam.Dock = DockStyle.Fill
        zoznam.ReadOnly = True
        zoznam.AllowUserToAddRows = False
        zoznam.MultiSelect = False
        zoznam.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        zoznam.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        zoznam.RowHeadersVisible = False
        Dim tlacidla = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 38}
        tlacidla.Controls.Add(priradit)
        Controls.Add(zoznam)
        Controls.Add(tlacidla)
        AddHandler priradit.Click, Sub() Vyber()
        AddHandler zoznam.CellDoubleClick, Sub(sender, e)
                                               If e.RowIndex >= 0 Then Vyber()
                                           End Sub
    End Sub

    Private Sub F_Uzivatelia_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Without Prirad the list is view-only: the button is hidden and double clicks do nothing.
        priradit.Visible = Prirad
        zoznam.DataSource = C_ParamProg.NacitajTabulku("SELECT KodUziv, Meno, Login, Inicialy, Aktiv FROM V_Uzivatelia ORDER BY Meno")
        ' The key stays in the bound table so that Vyber can read it from the current row.
        zoznam.Columns("KodUziv").Visible = False
    End Sub

    Private Sub Vyber()
        If Not Prirad OrElse zoznam.CurrentRow Is Nothing Then Return
        ' VybUziv is set only here. A window closed any other way leaves it Nothing, so callers
        ' test for Nothing after the window closes.
        VybUziv = zoznam.CurrentRow.Cells("KodUziv").Value
        Close()
    End Sub

End Class
