Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Spoločné správanie mriežok.
''' </summary>
Public Module M_Grids

    ''' <summary>
    ''' V menu riadku pridá "Kopírovať", ktoré skopíruje text aktívnej bunky.
    ''' </summary>
    Public Sub gridview_PopupMenuShowing(ByVal view As GridView, ByVal e As PopupMenuShowingEventArgs)
        If e.MenuType = GridMenuType.Row Then
            e.Menu.Items.Add(New DXMenuItem("Kopírovať", Sub(sender, args) KopirujBunku(view)))
        End If
    End Sub

    ''' <summary>
    ''' Kým je zoznam filtrovaný, riadky majú svetložlté pozadie, aby bolo vidno, že nie je úplný.
    ''' </summary>
    Public Sub ZmenaStyluAutoFind(ByVal sender As Object, ByVal e As RowStyleEventArgs)
        If CType(sender, GridView).ActiveFilterString <> "" Then
            e.Appearance.BackColor = Color.LightYellow
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+C skopíruje text aktívnej bunky hlavného pohľadu mriežky.
    ''' </summary>
    Public Sub grid_KeyDown(ByVal grid As GridControl, ByVal e As KeyEventArgs)
        If e.Control AndAlso e.KeyCode = Keys.C Then
            KopirujBunku(CType(grid.MainView, GridView))
            e.Handled = True
        End If
    End Sub

    Private Sub KopirujBunku(ByVal view As GridView)
        Dim text = view.GetFocusedDisplayText()
        ' Prázdny text schránka neprijme.
        If text <> "" Then Clipboard.SetText(text)
    End Sub

End Module
