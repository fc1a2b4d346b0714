Partial Class F_WordDokument
    Inherits System.Windows.Forms.Form

    Private ReadOnly vyber As New ComboBox()
    Private ReadOnly polia As New DataGridView()
    Private ReadOnly upozornenie As New Label()
    Private ReadOnly potvrdene As New CheckBox()
    Private ReadOnly vytvor As New Button()
End Class
