' Stand-in for DevExpress WinForms, written from the program's calls: forms, editors, buttons,
' message box and error provider, built on the plain Windows Forms controls.

Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Public Class XtraForm
        Inherits Form
    End Class

    Public Class XtraUserControl
        Inherits UserControl
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons) As DialogResult
            ' This shows the standard Windows Forms message box, whereas the real XtraMessageBox
            ' draws its own skinned dialog.
            Return MessageBox.Show(text, caption, buttons)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function
    End Class

    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Public Sub New()
            BorderStyle = BorderStyle.FixedSingle
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label
        ''' <summary>
        ''' StyleController is only stored here and changes nothing, whereas in DevExpress an
        ''' assigned style controller applies its appearance settings to the control.
        ''' </summary>
        Public Property StyleController As Object
    End Class

    ''' <summary>Button with an image left of the text; SuperTip is shown as a tooltip.</summary>
    Public Class SimpleButton
        Inherits Button
        Private _superTip As SuperToolTip
        Private _toolTip As ToolTip

        ''' <summary>
        ''' As in LabelControl, this StyleController is stored but applies no appearance.
        ''' </summary>
        Public Property StyleController As Object

        Public Sub New()
            TextImageRelation = TextImageRelation.ImageBeforeText
        End Sub

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                If _toolTip Is Nothing Then _toolTip = New ToolTip()
                ' Only the super tip's text is shown, as a plain Windows Forms tooltip, whereas
                ' DevExpress renders a SuperToolTip with its formatted title and items.
                _toolTip.SetToolTip(Me, If(value Is Nothing, "", value.GetText()))
            End Set
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _toolTip IsNot Nothing Then _toolTip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Check box; Properties.Caption is its text, EditValue its Checked state.</summary>
    Public Class CheckEdit
        Inherits CheckBox
        Implements IEditHost

        Public ReadOnly Property Properties As New RepositoryItemCheckEdit
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties.Owner = Me
        End Sub

        <Bindable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value)
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            If Properties.Loading Then Return
            MyBase.OnCheckedChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        Private Sub PropertiesChanged() Implements IEditHost.PropertiesChanged
            Text = Properties.Caption
            AutoCheck = Not Properties.ReadOnly
        End Sub
    End Class

    ''' <summary>
    ''' Text box whose EditValue can be bound (Binding "EditValue"): it gives back the value it was
    ''' set to while the text is unchanged, Nothing for an empty text, otherwise the text.
    ''' </summary>
    Public Class TextEdit
        Inherits TextBox
        Implements IEditHost

        Private _value As Object
        Private _shown As String = ""
        Private _setting As Boolean
        Private _modified As Boolean

        Public ReadOnly Property Properties As New RepositoryItemTextEdit
        Public Property StyleController As Object
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties.Owner = Me
        End Sub

        <Bindable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property EditValue As Object
            Get
                If Text = _shown Then Return _value
                If Text.Length = 0 Then Return Nothing
                Return Text
            End Get
            Set(value As Object)
                Dim old = EditValue
                _value = value
                _shown = If(value Is Nothing OrElse TypeOf value Is DBNull, "", Convert.ToString(value))
                ' A multiline box breaks lines only at CR LF.
                If Multiline Then _shown = _shown.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                _setting = True
                Try
                    Text = _shown
                Finally
                    _setting = False
                End Try
                If Not Object.Equals(old, value) Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If _setting Then Return
            _modified = True
            RaiseEvent EditValueChanged(Me, e)
        End Sub

        ' Mono's Binding writes every bound value back when the control validates, unchanged ones too,
        ' and the DataRow then counts as edited; as under .NET, only a value the user changed goes back.
        Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
            If Not _modified Then Return
            _modified = False
            MyBase.OnValidating(e)
        End Sub

        Private Sub PropertiesChanged() Implements IEditHost.PropertiesChanged
            [ReadOnly] = Properties.ReadOnly
        End Sub
    End Class

    Public Class MemoEdit
        Inherits TextEdit

        Public Property UseOptimizedRendering As Boolean

        Public Sub New()
            Multiline = True
            AcceptsReturn = True
            WordWrap = True
            ScrollBars = ScrollBars.Vertical
        End Sub
    End Class

    ''' <summary>Combo box of Properties.Items; EditValue is the chosen item or the typed text.</summary>
    Public Class ComboBoxEdit
        Inherits ComboBox
        Implements IEditHost

        Private _last As Object
        Private _setting As Boolean

        Public ReadOnly Property Properties As New RepositoryItemComboBox
        Public Property StyleController As Object
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Properties.Owner = Me
        End Sub

        <Bindable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property EditValue As Object
            Get
                If SelectedIndex >= 0 Then Return SelectedItem
                If Text.Length > 0 Then Return Text
                Return Nothing
            End Get
            Set(value As Object)
                Dim empty = value Is Nothing OrElse TypeOf value Is DBNull
                _setting = True
                Try
                    Dim i = If(empty, -1, FindStringExact(Convert.ToString(value)))
                    SelectedIndex = i
                    If i < 0 AndAlso DropDownStyle <> ComboBoxStyle.DropDownList Then Text = If(empty, "", Convert.ToString(value))
                Finally
                    _setting = False
                End Try
                CheckChanged()
            End Set
        End Property

        Private Sub CheckChanged()
            Dim v = EditValue
            If Object.Equals(v, _last) Then Return
            _last = v
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If Not _setting Then CheckChanged()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not _setting Then CheckChanged()
        End Sub

        Private Sub PropertiesChanged() Implements IEditHost.PropertiesChanged
            Dim v = EditValue
            _setting = True
            Try
                DropDownStyle = If(Properties.TextEditStyle = Global.DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
                Items.Clear()
                Items.AddRange(Properties.Items.ToArray())
            Finally
                _setting = False
            End Try
            EditValue = v
        End Sub
    End Class

    ''' <summary>
    ''' Drop-down list of the rows of Properties.DataSource (texts from DisplayMember); EditValue is
    ''' the ValueMember value of the chosen row, Nothing when none. The list is refilled when the
    ''' data source changes, and the current EditValue is selected again.
    ''' </summary>
    Public Class LookUpEdit
        Inherits ComboBox
        Implements IEditHost

        Private _value As Object
        Private _list As IBindingList
        Private _filling As Boolean
        Private _modified As Boolean

        Public ReadOnly Property Properties As New RepositoryItemLookUpEdit
        Public Property StyleController As Object
        Public Event EditValueChanged As EventHandler

        Private Class Entry
            Public Value As Object
            Public Text As String

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties.Owner = Me
        End Sub

        <Bindable(True), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property EditValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                Dim changed = Not Same(_value, value)
                _value = value
                ShowValue()
                If changed Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Private Shared Function Same(a As Object, b As Object) As Boolean
            If a Is Nothing OrElse TypeOf a Is DBNull Then Return b Is Nothing OrElse TypeOf b Is DBNull
            Return Object.Equals(a, b) OrElse (b IsNot Nothing AndAlso Convert.ToString(a) = Convert.ToString(b))
        End Function

        Private Sub PropertiesChanged() Implements IEditHost.PropertiesChanged
            Enabled = Not Properties.ReadOnly
            Dim l = TryCast(DataSourceHelper.GetList(Properties.DataSource), IBindingList)
            If l IsNot _list Then
                If _list IsNot Nothing Then RemoveHandler _list.ListChanged, AddressOf OnListChanged
                _list = l
                If l IsNot Nothing Then AddHandler l.ListChanged, AddressOf OnListChanged
            End If
            Fill()
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            Fill()
        End Sub

        Private Sub Fill()
            _filling = True
            BeginUpdate()
            Try
                Items.Clear()
                Dim rows = DataSourceHelper.GetList(Properties.DataSource)
                If rows IsNot Nothing Then
                    Dim props = DataSourceHelper.GetItemProperties(rows)
                    Dim vp = If(Properties.ValueMember = "" OrElse props Is Nothing, Nothing, props.Find(Properties.ValueMember, True))
                    Dim dp = If(Properties.DisplayMember = "" OrElse props Is Nothing, vp, props.Find(Properties.DisplayMember, True))
                    For Each o In rows
                        Items.Add(New Entry With {.Value = If(vp Is Nothing, o, vp.GetValue(o)), .Text = Convert.ToString(If(dp Is Nothing, o, dp.GetValue(o)))})
                    Next
                End If
            Finally
                EndUpdate()
                _filling = False
            End Try
            ShowValue()
        End Sub

        Private Sub ShowValue()
            Dim idx = -1
            For i = 0 To Items.Count - 1
                If Not (_value Is Nothing OrElse TypeOf _value Is DBNull) AndAlso Same(DirectCast(Items(i), Entry).Value, _value) Then idx = i : Exit For
            Next
            _filling = True
            Try
                SelectedIndex = idx
            Finally
                _filling = False
            End Try
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            If _filling Then Return
            Dim v = If(SelectedIndex < 0, Nothing, DirectCast(SelectedItem, Entry).Value)
            If Same(v, _value) Then Return
            _value = v
            _modified = True
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        ' Mono's Binding writes every bound value back when the control validates, unchanged ones too,
        ' and the DataRow then counts as edited; as under .NET, only a value the user changed goes back.
        Protected Overrides Sub OnValidating(e As System.ComponentModel.CancelEventArgs)
            If Not _modified Then Return
            _modified = False
            MyBase.OnValidating(e)
        End Sub

        ''' <summary>Delete or Ctrl+0 clears the value unless AllowNullInput is False.</summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If (e.KeyCode = Keys.Delete OrElse (e.Control AndAlso e.KeyCode = Keys.D0)) AndAlso
               Properties.AllowNullInput <> DefaultBoolean.False AndAlso Not Properties.ReadOnly Then
                EditValue = Nothing
                _modified = True
                e.Handled = True
            End If
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.DXErrorProvider

    Public Class DXErrorProvider
        Inherits ErrorProvider

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

End Namespace
