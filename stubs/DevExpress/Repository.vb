' Stand-in for DevExpress WinForms, written from the program's calls: editor settings
' (DevExpress.XtraEditors.Repository, .Controls, .Mask).

Namespace DevExpress.XtraEditors

    ''' <summary>An editor whose settings live in a RepositoryItem; told when they change.</summary>
    Friend Interface IEditHost
        Sub PropertiesChanged()
    End Interface

End Namespace

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>
    ''' This stub has no DisableTextEditor, unlike DevExpress, whose TextEditStyles has Standard,
    ''' DisableTextEditor and HideTextEditor.
    ''' </summary>
    Public Enum TextEditStyles
        Standard
        HideTextEditor
    End Enum

    ''' <summary>
    ''' This stub offers only Combo, unlike DevExpress, whose ButtonPredefines also has Ellipsis,
    ''' Close, Plus and many other predefined button kinds.
    ''' </summary>
    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public Property Kind As ButtonPredefines

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub
    End Class

    ''' <summary>Items of a combo box; changes are passed on to the editor showing them.</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)
        Friend Changed As Action

        Public Sub AddRange(values As Object())
            For Each i In values
                Items.Add(i)
            Next
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed?.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed?.Invoke()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Mask

    ''' <summary>
    ''' This stub has only None and Numeric, unlike DevExpress, whose MaskType also has DateTime,
    ''' RegEx, Simple, Regular and others.
    ''' </summary>
    Public Enum MaskType
        None
        Numeric
    End Enum

    Public Class MaskProperties
        Public Property EditMask As String = ""
        Public Property MaskType As MaskType = MaskType.None
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Settings of an editor, either of an editor control (its Properties) or of a grid column.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Friend Owner As IEditHost
        Private _readOnly As Boolean

        Public Property Name As String

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                OnChanged()
            End Set
        End Property

        Protected Sub OnChanged()
            Owner?.PropertiesChanged()
        End Sub

        ''' <summary>True between BeginInit and EndInit: the designer is setting the editor up, so it raises no change events.</summary>
        Friend Property Loading As Boolean

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Loading = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Loading = False
            OnChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public ReadOnly Property Mask As New Mask.MaskProperties
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Private _caption As String = ""

        ''' <summary>Text shown beside the check box.</summary>
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem
        Private _style As Controls.TextEditStyles

        Public ReadOnly Property Items As New Controls.ComboBoxItemCollection

        Public Sub New()
            Items.Changed = AddressOf OnChanged
        End Sub

        ''' <summary>HideTextEditor: only a listed item can be chosen.</summary>
        Public Property TextEditStyle As Controls.TextEditStyles
            Get
                Return _style
            End Get
            Set(value As Controls.TextEditStyles)
                _style = value
                OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>List of a LookUpEdit: rows of DataSource, value from ValueMember, text from DisplayMember.</summary>
    Public Class RepositoryItemLookUpEdit
        Inherits RepositoryItem
        Private _dataSource As Object
        Private _valueMember As String = ""
        Private _displayMember As String = ""

        Public Property NullText As String = ""
        Public Property AllowNullInput As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property AllowMouseWheel As Boolean = True
        Public ReadOnly Property Buttons As New List(Of Controls.EditorButton)

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                OnChanged()
            End Set
        End Property

        Public Property ValueMember As String
            Get
                Return _valueMember
            End Get
            Set(value As String)
                _valueMember = If(value, "")
                OnChanged()
            End Set
        End Property

        Public Property DisplayMember As String
            Get
                Return _displayMember
            End Get
            Set(value As String)
                _displayMember = If(value, "")
                OnChanged()
            End Set
        End Property
    End Class

End Namespace
