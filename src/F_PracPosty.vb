''' <summary>
''' Zoznam pracovných postov; nový post a úprava postu sa otvárajú v F_PracPost, ktorý po OK zoznam obnoví.
''' </summary>
Public Class F_PracPosty
    Inherits Form

    Private ReadOnly zoznam As New DataGridView()

    Public Sub New()
        ' F_PracPost obnovuje volajúce okno podľa jeho mena.
        Name = "F_PracPosty"
        Text = "Pracovné posty"
        Size = New Size(800, 500)
        zoznam.Dock = DockStyle.Fill
        zoznam.ReadOnly = True
        zoznam.AllowUserToAddRows = False
        zoznam.MultiSelect = False
        zoznam.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        zoznam.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        zoznam.RowHeadersVisible = False
        Dim novy = New Button With {.Text = "Nový", .AutoSize = True}
        Dim upravit = New Button With {.Text = "Upraviť", .AutoSize = True}
        Dim tlacidla = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 38}
        tlacidla.Controls.AddRange({novy, upravit})
        Controls.Add(zoznam)
        Controls.Add(tlacidla)
        ' Passing Nothing as the key means a new post.
        AddHandler novy.Click, Sub() Otvor(Nothing)
        AddHandler upravit.Click, Sub() UpravitVybrany()
        AddHandler zoznam.CellDoubleClick, Sub(sender, e)
                                               ' RowIndex is -1 for a double click on the column
                                               ' header, which is ignored.
                                               If e.RowIndex >= 0 Then UpravitVybrany()
                                           End Sub
        AddHandler Load, Sub() Obnovit(Nothing)
    End Sub

    ''' <summary>
    ''' Znovu načíta zoznam a nastaví sa na post kodPracPost.
    ''' </summary>
    Public Sub Obnovit(ByVal kodPracPost As Object)
        ' Each refresh binds a new table, so the columns are regenerated and the hiding and
        ' captions below must be applied again every time.
        zoznam.DataSource = C_ParamProg.NacitajTabulku("SELECT KodPracPost, PracPost, NazovOdd, NazovDivizia FROM V_PracPosty ORDER BY PracPost")
        zoznam.Columns("KodPracPost").Visible = False
        zoznam.Columns("PracPost").HeaderText = "Pracovný post"
        zoznam.Columns("NazovOdd").HeaderText = "Oddelenie"
        zoznam.Columns("NazovDivizia").HeaderText = "Divízia"
        For Each riadok As DataGridViewRow In zoznam.Rows
            ' Object.Equals matches only a key of the same boxed type and value, so Integer 5
            ' matches but Long 5 would not. The PracPost cell is used because the hidden key cell
            ' cannot become current. With Nothing no row matches.
            If Object.Equals(riadok.Cells("KodPracPost").Value, kodPracPost) Then zoznam.CurrentCell = riadok.Cells("PracPost")
        Next
    End Sub

    Private Sub UpravitVybrany()
        If zoznam.CurrentRow IsNot Nothing Then Otvor(zoznam.CurrentRow.Cells("KodPracPost").Value)
    End Sub

    Private Sub Otvor(ByVal kodPracPost As Object)
        ' Every open creates a new modeless detail window with ObnovitZoznam set.
        Dim frm = New F_PracPost(Me) With {.ObnovitZoznam = True}
        If kodPracPost Is Nothing Then
            ' Only a new post gets n = 1; an edited post gets its key instead.
            frm.n = 1
        Else
            frm.KodPracPost = kodPracPost
        End If
        frm.Show()
    End Sub

End Class
