' Shows a dialog for one contract row where the user picks a Word template, reviews and edits
' prefilled values in a grid, and writes a .docx document. Values start from
' WordDokumentGenerator.Predvypln and live in _values, keyed by field name. Each grid row carries
' its key in Tag, and ZachovajHodnoty copies grid text back into _values before every template
' switch, payment recomputation or generation. Generation runs only after OverUdaje reports no
' errors and the confirmation box is ticked; the file is then saved through a dialog and opened
' with the shell.
Imports System.IO

Partial Public Class F_WordDokument
    Inherits Form

    Private ReadOnly _adresar As String
    Private ReadOnly _row As DataRow
    Private ReadOnly _values As Dictionary(Of String, String)
    ''' <summary>
    ''' True only while ZmenaSablony refills the grid, so that ZmenaHodnoty ignores cell events
    ''' raised during population.
    ''' </summary>
    Private _plnim As Boolean

    Public Sub New(row As DataRow, adresar As String)
        _row = row
        _adresar = adresar
        ' One dictionary shared by all templates, so a value typed under one template carries over
        ' to another that uses the same field key.
        _values = WordDokumentGenerator.Predvypln(row)
        Text = "Tlač dokumentov – " & WordDokumentGenerator.Hodnota(row, "CisloZmluvy")
        Size = New Size(900, 730)
        MinimumSize = New Size(740, 570)
        StartPosition = FormStartPosition.CenterParent
        Font = New Font("Segoe UI", 10)
        Dim root = New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 1, .RowCount = 6, .Padding = New Padding(12)}
        With root
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 35))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 108))
            .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 62))
            .RowStyles.Add(New RowStyle(SizeType.Absolute, 44))
            .Controls.Add(New Label With {.Text = "Údaje sú z otvorenej zmluvy. Skontrolujte ich; tlač zmeny zmluvy neukladá. Povinné polia: *.", .Dock = DockStyle.Fill}, 0, 0)
            vyber.DropDownStyle = ComboBoxStyle.DropDownList
            vyber.Dock = DockStyle.Fill
            .Controls.Add(vyber, 0, 1)
            upozornenie.Dock = DockStyle.Fill
            upozornenie.ForeColor = Color.FromArgb(90, 55, 0)
            .Controls.Add(upozornenie, 0, 2)
            polia.Dock = DockStyle.Fill
            polia.AllowUserToAddRows = False
            polia.AllowUserToDeleteRows = False
            polia.RowHeadersVisible = False
            polia.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            polia.BackgroundColor = Color.White
            polia.SelectionMode = DataGridViewSelectionMode.CellSelect
            polia.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Pole", .HeaderText = "Údaj", .ReadOnly = True, .FillWeight = 45})
            polia.Columns.Add(New DataGridViewTextBoxColumn() With {.Name = "Hodnota", .HeaderText = "Hodnota", .FillWeight = 55})
            .Controls.Add(polia, 0, 3)
            potvrdene.Dock = DockStyle.Fill
            potvrdene.Text = "Skontroloval(a) som zvolený vzor, údaje, ceny a daňový režim. Pri protokole dopĺňam skutočný dátum odovzdania; vytvorenie dokumentu nemení stav zákazky."
            .Controls.Add(potvrdene, 0, 4)
            Dim buttons = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.RightToLeft}
            Dim zavriet = New Button With {.Text = "Zavrieť", .Width = 105, .Height = 33, .DialogResult = DialogResult.Cancel}
            vytvor.Text = "Vytvoriť a otvoriť vo Worde"
            vytvor.Width = 245
            vytvor.Height = 33
            buttons.Controls.Add(zavriet)
            buttons.Controls.Add(vytvor)
            .Controls.Add(buttons, 0, 5)
            Controls.Add(root)
            CancelButton = zavriet
        End With
        ' Handlers are attached before the template list is filled, so setting SelectedIndex below
        ' already runs ZmenaSablony and fills the grid.
        AddHandler vyber.SelectedIndexChanged, AddressOf ZmenaSablony
        AddHandler polia.CellEndEdit, AddressOf ZmenaHodnoty
        AddHandler vytvor.Click, AddressOf VytvorKlik
        For Each sablonaZoZoznamu In WordDokumentGenerator.NacitajSablony(_adresar)
            vyber.Items.Add(sablonaZoZoznamu)
        Next
        ' With no templates the grid stays empty and VytvorKlik returns without a message, because
        ' Sablona() is Nothing.
        If vyber.Items.Count > 0 Then vyber.SelectedIndex = 0
    End Sub

    Private Function Sablona() As WordSablona
        ' Yields Nothing when nothing is selected or the selected item is not a WordSablona.
        Return TryCast(vyber.SelectedItem, WordSablona)
    End Function

    Private Sub ZachovajHodnoty()
        For Each riadok As DataGridViewRow In polia.Rows
            ' Only rows currently shown are copied, so keys of fields missing from the current
            ' template keep their earlier values; an empty cell becomes an empty string.
            _values(CStr(riadok.Tag)) = Convert.ToString(riadok.Cells("Hodnota").Value).Trim()
        Next
    End Sub

    Private Sub ZmenaSablony(sender As Object, e As EventArgs)
        ' Commits a cell still being edited so its text reaches _values before the grid is
        ' rebuilt; on the first call the grid is empty and nothing is copied.
        polia.EndEdit()
        ZachovajHodnoty()
        Dim vzor = Me.Sablona()
        If vzor Is Nothing Then Return
        ' Any template change clears the confirmation, so the user must re-check the new
        ' template's data.
        potvrdene.Checked = False
        Dim upozornenia = vzor.Upozornenie
        Dim typ = WordDokumentGenerator.Hodnota(_row, "OdbSukrOsoba")
        ' The mismatch warning appears only when the contract value parses as a Boolean and the
        ' template is for the other customer type; other text and a template for any customer add
        ' no warning.
        If typ <> "" Then
            Dim consumer As Boolean
            If Boolean.TryParse(typ, consumer) AndAlso vzor.TypZakaznika = If(consumer, "company", "consumer") Then upozornenia &= Environment.NewLine & "Typ zákazníka v zmluve sa líši od vybraného vzoru. Overte výber."
        End If
        upozornenie.Text = "Prázdne nepovinné údaje zostanú prázdne. Dátum podpisu/odovzdania a cenu s DPH zadajte podľa zákazky. Pevné obchodné podmienky sa preberajú z pôvodného vzoru." & Environment.NewLine & upozornenia
        ' Payments are recomputed for the new template before the grid is built, so the read-only
        ' payment rows show current amounts.
        WordDokumentGenerator.VypocitajPlatby(vzor, _values)
        _plnim = True
        Try
            polia.Rows.Clear()
            For Each pole In vzor.Polia
                ' The label gets " *" for fields required by this template; a key absent from
                ' _values shows an empty cell.
                Dim index = polia.Rows.Add(WordDokumentGenerator.NazovPola(pole) & If(WordDokumentGenerator.Povinne(pole, vzor), " *", ""), If(_values.ContainsKey(pole), _values(pole), ""))
                polia.Rows(index).Tag = pole
                ' The two payment rows are derived values, locked against editing and tinted so
                ' they read as calculated.
                If pole = "PrvaPlatba" OrElse pole = "Doplatok" Then
                    polia.Rows(index).Cells("Hodnota").ReadOnly = True
                    polia.Rows(index).DefaultCellStyle.BackColor = Color.FromArgb(240, 244, 248)
                End If
            Next
        Finally
            ' Runs even if population throws, so later edits are not silently ignored.
            _plnim = False
        End Try
    End Sub

    Private Sub ZmenaHodnoty(sender As Object, e As DataGridViewCellEventArgs)
        If _plnim OrElse Me.Sablona() Is Nothing Then Return
        ZachovajHodnoty()
        potvrdene.Checked = False
        ' After any edit the payments are recomputed and only the two derived rows are written
        ' back, since every other cell already matches _values.
        WordDokumentGenerator.VypocitajPlatby(Sablona(), _values)
        For Each riadok As DataGridViewRow In polia.Rows
            Dim pole = CStr(riadok.Tag)
            If pole = "PrvaPlatba" OrElse pole = "Doplatok" Then riadok.Cells("Hodnota").Value = _values(pole)
        Next
    End Sub

    Private Sub VytvorKlik(sender As Object, e As EventArgs)
        Try
            polia.EndEdit()
            ZachovajHodnoty()
            Dim vzor = Me.Sablona()
            If vzor Is Nothing Then Return
            WordDokumentGenerator.VypocitajPlatby(vzor, _values)
            ' Validation runs before the confirmation check, so missing or invalid data is
            ' reported first.
            Dim chyby = WordDokumentGenerator.OverUdaje(vzor, _values)
            If chyby.Count > 0 Then
                MessageBox.Show(Me, String.Join(Environment.NewLine, chyby), "Chýbajúce alebo neplatné údaje", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            If Not potvrdene.Checked Then
                MessageBox.Show(Me, "Po kontrole údajov označte potvrdenie pod tabuľkou.", "Kontrola údajov", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim zaklad = WordDokumentGenerator.Hodnota(_row, "CisloZmluvy")
            ' Characters not allowed in file names are replaced with "_", so a contract number
            ' "A/7" becomes "A_7".
            For Each znak In Path.GetInvalidFileNameChars()
                zaklad = zaklad.Replace(znak, "_"c)
            Next
            ' The suggested name joins the cleaned contract number, the template file name without
            ' extension, the current time as yyyyMMdd_HHmmss and six hex characters of a new GUID,
            ' so repeated prints do not collide.
            Using dialog = New SaveFileDialog() With {.Filter = "Word dokument (*.docx)|*.docx", .DefaultExt = "docx", .AddExtension = True, .FileName = zaklad & "_" & Path.GetFileNameWithoutExtension(vzor.Subor) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & "_" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".docx"}
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                WordDokumentGenerator.Vytvor(_adresar, vzor, _values, dialog.FileName)
                ' The document already exists here, so a failure to launch it is reported as
                ' information, not as an error.
                Try
                    Dim spustac = New ProcessStartInfo(dialog.FileName) With {.UseShellExecute = True}
                    Process.Start(spustac)
                Catch ex As Exception
                    MessageBox.Show(Me, "Dokument bol vytvorený: " & dialog.FileName & Environment.NewLine & "Automatické otvorenie sa nepodarilo. Otvorte ho vo Worde.", "Dokument uložený", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            End Using
        Catch ex As Exception
            ' Errors from validation, saving or WordDokumentGenerator.Vytvor end up here and show
            ' only the exception message.
            MessageBox.Show(Me, ex.Message, "Dokument sa nepodarilo vytvoriť", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class

''' <summary>
''' Describes one template: Subor is its file, Polia lists the field keys in grid order, and
''' TypZakaznika is compared with "company" or "consumer" for the mismatch warning; ToString returns
''' Nazov so the combo box shows the name.
''' </summary>
Public Class WordSablona
    Public Property Nazov As String
    Public Property Subor As String
    Public Property TypZakaznika As String
    Public Property Platby As String
    Public Property Upozornenie As String
    Public Property Polia As List(Of String)
    Public Overrides Function ToString() As String
        Return Nazov
    End Function
End Class
