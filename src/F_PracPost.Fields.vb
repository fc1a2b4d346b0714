' Declares the controls, data components and form-level state of the work-post editing form; the
' logic that uses them is in the other part of F_PracPost. Each control declared WithEvents can be
' wired by a Handles clause there, which is how the buttons, the file grid, the worker grid and
' the check box reach their handlers. SQLDataDS is the shared store: the load routines fill its
' tables, the binding sources and grids show them, and the table adapters read from and write to
' it. The fields in the region at the end carry the post key, the parent codes and the form to
' refresh between the properties, load_data and the save path.
Imports DevExpress.XtraEditors.DXErrorProvider

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class F_PracPost
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components can be Nothing, so it is checked before Dispose is called. On the finalizer
        ' path (disposing = False), only the base class cleanup runs.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base XtraForm disposal runs on both paths, after the container, so the form's own
        ' controls and handle are released too.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabPracPoz As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents KodPracPozTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents tabSubory As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl3 As DevExpress.XtraLayout.LayoutControl
    ''' <summary>
    ''' grSubory and its view gwSubory list SQLDataDS.V_Subory rows. The file handlers take the file
    ''' key from colKodSubor of the focused row, and use colNazovSuboru to decide whether a stored
    ''' file has to be removed before the record.
    ''' </summary>
    Friend WithEvents grSubory As DevExpress.XtraGrid.GridControl
    Friend WithEvents gwSubory As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colKodSubor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKodModul As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKodZmluvy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKodSprievDok1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKodON As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPopis As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCesta As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNazovSuboru As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVyt1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDatVyt1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVytMeno As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colVytINI As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModulSkratka As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colModul As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCisloZmluvy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSlangNazov As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNazovStavba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdresaStavby As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colObjednavatel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKodTypSubor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTypSubSkratka As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTypSub As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LayoutControlGroup6 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem20 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btStorno As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BTOk As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Typed dataset shared by the whole form. load_data fills T_PracPosty, LoadPrac fills
    ''' V_Uzivatelia, LoadSubory fills V_Subory and LoadPodrPosty fills V_PracPosty.
    ''' F_PracPost_FormClosing checks HasChanges across all of it.
    ''' </summary>
    Friend WithEvents SQLDataDS As Kusto.SQLDataDS
    ''' <summary>
    ''' Current is the single edited post row. load_data adds it when n = 1, or leaves the one
    ''' loaded row current. uloz reads KodPracPost back from it after saving.
    ''' </summary>
    Friend WithEvents TPracPostyBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents tabPracovnici As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl2 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents grUziv As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' Worker grid view over V_Uzivatelia. ObnovitPrac refocuses a row after each reload, and
    ''' btnZmazPrac_Click takes the worker key from colKodUziv of the focused row.
    ''' </summary>
    Friend WithEvents gwUziv As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colKodUziv As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAktiv As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMeno As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colInicialy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ciPoznamka As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents VUzivateliaBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' kontrola marks PracPostTextEdit here when it is empty, and clears the mark with an empty
    ''' message once it has a value.
    ''' </summary>
    Friend WithEvents DxErrorProvider1 As DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider
    Friend WithEvents LayoutControlGroup4 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup5 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents VPracNaplneBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents btnOtvSubor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnPridSubor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnStiahnutSub As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem9 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnCopyClip As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem10 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents btnZmazatSub As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem11 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents VSuboryBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' The three lookups get their lists from F_Main.ParamProg in F_PracPost_Load. BTOk_Click
    ''' reloads the ParamProg post list after each save, so NadrPostLookUpEdit can offer a new or
    ''' renamed post the next time a form binds it.
    ''' </summary>
    Friend WithEvents NadrPostLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents KodOddLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LayoutControlItem12 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem13 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem14 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents tabCinnosti As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabTechPostup As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl6 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents CinnostiMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup9 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup11 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem17 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControl5 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents TechnPostupMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup8 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup10 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem16 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents PracPostTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents UcelTextEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents tabPoziadavky As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl4 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents PozNaPracPozMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup3 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup12 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents tabPravomoci As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabZodp As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabKomLinie As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LayoutControl7 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents PravomociMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup7 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControl8 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ZodpovednostMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup13 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem15 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControl9 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents KomLinieMemoEdit As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LayoutControlGroup14 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem18 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlGroup15 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup16 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup17 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents tabPodrPosty As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents KodDivLookUpEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LayoutControlItem19 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnPridatPrac As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnZmazPrac As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControl10 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents gwPodrPosty As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlGroup18 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem21 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents VPracPostyBindingSource As System.Windows.Forms.BindingSource
    ''' <summary>
    ''' V_PracPostyTableAdapter is used only through FillByNadrPost in LoadPodrPosty.
    ''' T_PracPostyTableAdapter is used only for Update in uloz. The post row itself is read with a
    ''' separate SqlDataAdapter in load_data.
    ''' </summary>
    Friend WithEvents V_PracPostyTableAdapter As Kusto.SQLDataDSTableAdapters.V_PracPostyTableAdapter
    Friend WithEvents colPracPost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNazovDivizia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNazovOdd As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents T_PracPostyTableAdapter As Kusto.SQLDataDSTableAdapters.T_PracPostyTableAdapter
    ''' <summary>
    ''' When checked, LoadPrac lists only workers with Aktiv set. Toggling the box reloads the list
    ''' but not the tab counts, which cover all linked workers.
    ''' </summary>
    Friend WithEvents eIbaPlatne As DevExpress.XtraEditors.CheckEdit

#Region "Globalne premenne"
    ''' <summary>
    ''' _KodPracPost has no As clause, so it is Object. It is set by the KodPracPost property,
    ''' overwritten from the new row in load_data, and read back again in uloz. Every query and link
    ''' operation on the form uses it as the post key.
    ''' </summary>
    Dim _KodPracPost
    ''' <summary>
    ''' The opener passed to the constructor. BTOk_Click reads it only when ObnovitZoznam is True,
    ''' and uses only its Name to choose which refresh method to call. So a caller that sets
    ''' ObnovitZoznam must pass the form.
    ''' </summary>
    Dim _FormNaObnovu As Form
    ''' <summary>
    ''' Parent codes, also Object. load_data copies them into the row only when n = 1 and
    ''' M_Rozne.prazdna reports them non-empty, so for an existing post they have no effect.
    ''' </summary>
    Dim _KodOdd, _KodDiv

    Dim DSPom As SQLDataDS

#End Region

End Class
