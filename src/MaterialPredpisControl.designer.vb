<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaterialPredpisControl
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaterialPredpisControl))
        Me.gr = New DevExpress.XtraGrid.GridControl()
        Me.gw = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.stav = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.info = New DevExpress.XtraEditors.LabelControl()
        Me.source = New System.Windows.Forms.BindingSource(Me.components)
        Me.layout = New DevExpress.XtraLayout.LayoutControl()
        Me.root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.toolbar = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.spacer = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.typ = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.mnozstvo = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.poradie = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.pridat = New DevExpress.XtraEditors.SimpleButton()
        Me.zmazat = New DevExpress.XtraEditors.SimpleButton()
        Me.ulozit = New DevExpress.XtraEditors.SimpleButton()
        Me.obnovit = New DevExpress.XtraEditors.SimpleButton()
        Me.stavItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.pridatItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.zmazatItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ulozitItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.obnovitItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.gridItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.infoItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.colMaterialPoradie = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialTyp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialNazov = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialOznacenie = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialSpecifikacia = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialMnozstvo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialMJ = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMaterialPoznamka = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.gr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gw, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stav.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.source, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.toolbar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.typ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnozstvo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.poradie, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stavItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pridatItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.zmazatItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ulozitItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.obnovitItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.infoItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.layout.SuspendLayout()
        '
        'gr
        '
        Me.gr.DataSource = Me.source
        Me.gr.MainView = Me.gw
        Me.gr.Name = "gr"
        Me.gr.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.typ, Me.mnozstvo, Me.poradie})
        Me.gr.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gw})
        '
        'gw
        '
        Me.gw.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colMaterialPoradie, Me.colMaterialTyp, Me.colMaterialNazov, Me.colMaterialOznacenie, Me.colMaterialSpecifikacia, Me.colMaterialMnozstvo, Me.colMaterialMJ, Me.colMaterialPoznamka})
        Me.gw.GridControl = Me.gr
        Me.gw.Name = "gw"
        Me.gw.OptionsBehavior.AutoPopulateColumns = False
        Me.gw.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gw.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.gw.OptionsCustomization.AllowRowSizing = True
        Me.gw.OptionsDetail.AllowZoomDetail = False
        Me.gw.OptionsDetail.EnableMasterViewMode = False
        Me.gw.OptionsDetail.ShowDetailTabs = False
        Me.gw.OptionsFilter.ShowAllTableValuesInFilterPopup = True
        Me.gw.OptionsSelection.MultiSelect = True
        Me.gw.OptionsView.ColumnAutoWidth = False
        Me.gw.OptionsView.ShowAutoFilterRow = True
        Me.gw.OptionsView.ShowDetailButtons = False
        Me.gw.OptionsView.ShowFooter = True
        Me.gw.OptionsView.ShowGroupPanel = False
        '
        'stav
        '
        Me.stav.Location = New System.Drawing.Point(73, 12)
        Me.stav.Name = "stav"
        Me.stav.Properties.Items.AddRange(New Object() {"Rozpracovaný", "Schválený"})
        Me.stav.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.stav.Size = New System.Drawing.Size(157, 20)
        Me.stav.StyleController = Me.layout
        Me.stav.TabIndex = 5
        '
        'info
        '
        Me.info.Location = New System.Drawing.Point(12, 578)
        Me.info.Name = "info"
        Me.info.Size = New System.Drawing.Size(4, 13)
        Me.info.StyleController = Me.layout
        Me.info.TabIndex = 8
        '
        'layout
        '
        Me.layout.Controls.Add(Me.stav)
        Me.layout.Controls.Add(Me.pridat)
        Me.layout.Controls.Add(Me.zmazat)
        Me.layout.Controls.Add(Me.ulozit)
        Me.layout.Controls.Add(Me.obnovit)
        Me.layout.Controls.Add(Me.gr)
        Me.layout.Controls.Add(Me.info)
        Me.layout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layout.Name = "layout"
        Me.layout.Root = Me.root
        Me.layout.Size = New System.Drawing.Size(1200, 600)
        '
        'root
        '
        Me.root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.root.GroupBordersVisible = False
        Me.root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.toolbar, Me.gridItem, Me.infoItem})
        Me.root.Name = "root"
        Me.root.Size = New System.Drawing.Size(1200, 600)
        Me.root.TextVisible = False
        '
        'toolbar
        '
        Me.toolbar.GroupBordersVisible = False
        Me.toolbar.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.stavItem, Me.pridatItem, Me.zmazatItem, Me.ulozitItem, Me.obnovitItem, Me.spacer})
        Me.toolbar.Name = "toolbar"
        Me.toolbar.Size = New System.Drawing.Size(1180, 50)
        '
        'spacer
        '
        Me.spacer.Location = New System.Drawing.Point(750, 0)
        Me.spacer.Name = "spacer"
        Me.spacer.Size = New System.Drawing.Size(406, 26)
        Me.spacer.TextSize = New System.Drawing.Size(0, 0)
        '
        'typ
        '
        Me.typ.Items.AddRange(New Object() {"Materiál", "Príslušenstvo"})
        Me.typ.Name = "typ"
        Me.typ.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'mnozstvo
        '
        Me.mnozstvo.Mask.EditMask = "n4"
        Me.mnozstvo.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.mnozstvo.Name = "mnozstvo"
        '
        'poradie
        '
        Me.poradie.Mask.EditMask = "d"
        Me.poradie.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.poradie.Name = "poradie"
        '
        'pridat
        '
        Me.pridat.Image = CType(resources.GetObject("pridat.Image"), System.Drawing.Image)
        Me.pridat.Name = "pridat"
        Me.pridat.Text = "Pridať"
        '
        'zmazat
        '
        Me.zmazat.Image = CType(resources.GetObject("zmazat.Image"), System.Drawing.Image)
        Me.zmazat.Name = "zmazat"
        Me.zmazat.Text = "Zmazať"
        '
        'ulozit
        '
        Me.ulozit.Image = CType(resources.GetObject("ulozit.Image"), System.Drawing.Image)
        Me.ulozit.Name = "ulozit"
        Me.ulozit.Text = "Uložiť predpis"
        '
        'obnovit
        '
        Me.obnovit.Image = CType(resources.GetObject("obnovit.Image"), System.Drawing.Image)
        Me.obnovit.Name = "obnovit"
        Me.obnovit.Text = "Obnoviť"
        '
        'stavItem
        '
        Me.stavItem.Control = Me.stav
        Me.stavItem.Location = New System.Drawing.Point(0, 0)
        Me.stavItem.MaxSize = New System.Drawing.Size(230, 26)
        Me.stavItem.MinSize = New System.Drawing.Size(230, 26)
        Me.stavItem.Name = "stavItem"
        Me.stavItem.Size = New System.Drawing.Size(230, 26)
        Me.stavItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.stavItem.Text = "Stav predpisu"
        Me.stavItem.TextSize = New System.Drawing.Size(70, 13)
        '
        'pridatItem
        '
        Me.pridatItem.Control = Me.pridat
        Me.pridatItem.Location = New System.Drawing.Point(230, 0)
        Me.pridatItem.MaxSize = New System.Drawing.Size(130, 26)
        Me.pridatItem.MinSize = New System.Drawing.Size(130, 26)
        Me.pridatItem.Name = "pridatItem"
        Me.pridatItem.Size = New System.Drawing.Size(130, 26)
        Me.pridatItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.pridatItem.TextVisible = False
        '
        'zmazatItem
        '
        Me.zmazatItem.Control = Me.zmazat
        Me.zmazatItem.Location = New System.Drawing.Point(360, 0)
        Me.zmazatItem.MaxSize = New System.Drawing.Size(130, 26)
        Me.zmazatItem.MinSize = New System.Drawing.Size(130, 26)
        Me.zmazatItem.Name = "zmazatItem"
        Me.zmazatItem.Size = New System.Drawing.Size(130, 26)
        Me.zmazatItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.zmazatItem.TextVisible = False
        '
        'ulozitItem
        '
        Me.ulozitItem.Control = Me.ulozit
        Me.ulozitItem.Location = New System.Drawing.Point(490, 0)
        Me.ulozitItem.MaxSize = New System.Drawing.Size(130, 26)
        Me.ulozitItem.MinSize = New System.Drawing.Size(130, 26)
        Me.ulozitItem.Name = "ulozitItem"
        Me.ulozitItem.Size = New System.Drawing.Size(130, 26)
        Me.ulozitItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.ulozitItem.TextVisible = False
        '
        'obnovitItem
        '
        Me.obnovitItem.Control = Me.obnovit
        Me.obnovitItem.Location = New System.Drawing.Point(620, 0)
        Me.obnovitItem.MaxSize = New System.Drawing.Size(130, 26)
        Me.obnovitItem.MinSize = New System.Drawing.Size(130, 26)
        Me.obnovitItem.Name = "obnovitItem"
        Me.obnovitItem.Size = New System.Drawing.Size(130, 26)
        Me.obnovitItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.obnovitItem.TextVisible = False
        '
        'gridItem
        '
        Me.gridItem.Control = Me.gr
        Me.gridItem.Location = New System.Drawing.Point(0, 50)
        Me.gridItem.Name = "gridItem"
        Me.gridItem.Size = New System.Drawing.Size(1180, 513)
        Me.gridItem.TextVisible = False
        '
        'infoItem
        '
        Me.infoItem.Control = Me.info
        Me.infoItem.Location = New System.Drawing.Point(0, 563)
        Me.infoItem.Name = "infoItem"
        Me.infoItem.Size = New System.Drawing.Size(1180, 17)
        Me.infoItem.TextVisible = False
        '
        'colMaterialPoradie
        '
        Me.colMaterialPoradie.Caption = "Poradie"
        Me.colMaterialPoradie.ColumnEdit = Me.poradie
        Me.colMaterialPoradie.FieldName = "Poradie"
        Me.colMaterialPoradie.Name = "colMaterialPoradie"
        Me.colMaterialPoradie.Visible = True
        Me.colMaterialPoradie.VisibleIndex = 0
        Me.colMaterialPoradie.Width = 65
        '
        'colMaterialTyp
        '
        Me.colMaterialTyp.Caption = "Typ"
        Me.colMaterialTyp.ColumnEdit = Me.typ
        Me.colMaterialTyp.FieldName = "Typ"
        Me.colMaterialTyp.Name = "colMaterialTyp"
        Me.colMaterialTyp.Visible = True
        Me.colMaterialTyp.VisibleIndex = 1
        Me.colMaterialTyp.Width = 120
        '
        'colMaterialNazov
        '
        Me.colMaterialNazov.Caption = "Názov"
        Me.colMaterialNazov.FieldName = "Nazov"
        Me.colMaterialNazov.Name = "colMaterialNazov"
        Me.colMaterialNazov.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "Nazov", "Položky: {0}")})
        Me.colMaterialNazov.Visible = True
        Me.colMaterialNazov.VisibleIndex = 2
        Me.colMaterialNazov.Width = 220
        '
        'colMaterialOznacenie
        '
        Me.colMaterialOznacenie.Caption = "Kód / označenie"
        Me.colMaterialOznacenie.FieldName = "Oznacenie"
        Me.colMaterialOznacenie.Name = "colMaterialOznacenie"
        Me.colMaterialOznacenie.Visible = True
        Me.colMaterialOznacenie.VisibleIndex = 3
        Me.colMaterialOznacenie.Width = 130
        '
        'colMaterialSpecifikacia
        '
        Me.colMaterialSpecifikacia.Caption = "Špecifikácia"
        Me.colMaterialSpecifikacia.FieldName = "Specifikacia"
        Me.colMaterialSpecifikacia.Name = "colMaterialSpecifikacia"
        Me.colMaterialSpecifikacia.Visible = True
        Me.colMaterialSpecifikacia.VisibleIndex = 4
        Me.colMaterialSpecifikacia.Width = 240
        '
        'colMaterialMnozstvo
        '
        Me.colMaterialMnozstvo.Caption = "Množstvo"
        Me.colMaterialMnozstvo.ColumnEdit = Me.mnozstvo
        Me.colMaterialMnozstvo.DisplayFormat.FormatString = "0.####"
        Me.colMaterialMnozstvo.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.colMaterialMnozstvo.FieldName = "Mnozstvo"
        Me.colMaterialMnozstvo.Name = "colMaterialMnozstvo"
        Me.colMaterialMnozstvo.Visible = True
        Me.colMaterialMnozstvo.VisibleIndex = 5
        Me.colMaterialMnozstvo.Width = 100
        '
        'colMaterialMJ
        '
        Me.colMaterialMJ.Caption = "MJ"
        Me.colMaterialMJ.FieldName = "MJ"
        Me.colMaterialMJ.Name = "colMaterialMJ"
        Me.colMaterialMJ.Visible = True
        Me.colMaterialMJ.VisibleIndex = 6
        Me.colMaterialMJ.Width = 65
        '
        'colMaterialPoznamka
        '
        Me.colMaterialPoznamka.Caption = "Poznámka"
        Me.colMaterialPoznamka.FieldName = "Poznamka"
        Me.colMaterialPoznamka.Name = "colMaterialPoznamka"
        Me.colMaterialPoznamka.Visible = True
        Me.colMaterialPoznamka.VisibleIndex = 7
        Me.colMaterialPoznamka.Width = 240
        '
        'MaterialPredpisControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.layout)
        Me.Name = "MaterialPredpisControl"
        Me.Size = New System.Drawing.Size(1200, 600)
        CType(Me.gr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gw, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stav.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.source, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.toolbar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.typ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnozstvo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.poradie, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stavItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pridatItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.zmazatItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ulozitItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.obnovitItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.infoItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gr As DevExpress.XtraGrid.GridControl
    Friend WithEvents gw As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents stav As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents info As DevExpress.XtraEditors.LabelControl
    Friend WithEvents source As System.Windows.Forms.BindingSource
    Friend WithEvents layout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents toolbar As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents spacer As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents typ As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents mnozstvo As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents poradie As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents pridat As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents zmazat As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ulozit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents obnovit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents stavItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents pridatItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents zmazatItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ulozitItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents obnovitItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents gridItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents infoItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents colMaterialPoradie As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialTyp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialNazov As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialOznacenie As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialSpecifikacia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialMnozstvo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialMJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaterialPoznamka As DevExpress.XtraGrid.Columns.GridColumn

End Class
