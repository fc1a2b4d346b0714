' Stand-in for DevExpress WinForms, written from the program's calls: a layout panel that places
' each item's control at the item's Location and Size, with the item's text as a label.

Namespace DevExpress.XtraLayout.Utils

    ''' <summary>
    ''' This stub has only Always and Never, unlike DevExpress, whose LayoutVisibility also has
    ''' OnlyInCustomization and OnlyInRuntime.
    ''' </summary>
    Public Enum LayoutVisibility
        Always
        Never
    End Enum

End Namespace

Namespace DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        [Default]
        Custom
    End Enum

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    ''' <summary>Common settings of layout items and groups; Location is within the parent group.</summary>
    Public MustInherit Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Text As String = ""
        Public Property CustomizationFormText As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType
        Public Property TextSize As Size
        Public Property TextToControlDistance As Integer = 5
        Public Property TextVisible As Boolean = True
        Public Property Visibility As Utils.LayoutVisibility = Utils.LayoutVisibility.Always

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem
        Public Property Control As Control
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem
        Public Property AllowHotTrack As Boolean
    End Class

    ''' <summary>Group of items; with borders it is drawn as a frame (with its Text as caption).</summary>
    Public Class LayoutControlGroup
        Inherits BaseLayoutItem
        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property GroupBordersVisible As Boolean = True
        Public Property EnableIndentsWithoutBorders As Global.DevExpress.Utils.DefaultBoolean = Global.DevExpress.Utils.DefaultBoolean.Default
    End Class

    ''' <summary>
    ''' Panel that places the control of each LayoutControlItem of Root (and nested groups) at the
    ''' item's rectangle, with a label for the item's Text when TextVisible. When the panel is larger
    ''' or smaller than Root.Size, the difference goes to the widest (tallest) item that has no fixed
    ''' size: everything beyond a line through it moves, what crosses the line grows.
    ''' </summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Private Const RootIndent = 10, GroupIndent = 12, CaptionHeight = 31, ItemPadding = 2, LabelGap = 3

        Private _root As LayoutControlGroup
        Private _init As Boolean
        Private _busy As Boolean
        Private ReadOnly _labels As New Dictionary(Of LayoutControlItem, Label)
        Private ReadOnly _frames As New List(Of (Group As LayoutControlGroup, Bounds As Rectangle))
        Private ReadOnly _parent As New Dictionary(Of BaseLayoutItem, LayoutControlGroup)

        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm

        Public Property Root As LayoutControlGroup
            Get
                Return _root
            End Get
            Set(value As LayoutControlGroup)
                _root = value
                PerformLayout()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _init = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _init = False
            Arrange()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Arrange()
        End Sub

        ' Rectangles of all items and groups in Root's coordinates.
        Private Sub Collect(g As LayoutControlGroup, bounds As Rectangle, isRoot As Boolean, all As List(Of (Item As BaseLayoutItem, Bounds As Rectangle)))
            all.Add((g, bounds))
            Dim inner As Point
            If g.GroupBordersVisible Then
                inner = New Point(bounds.X + GroupIndent, bounds.Y + If(g.TextVisible, CaptionHeight, GroupIndent))
            ElseIf isRoot Then
                inner = New Point(bounds.X + RootIndent, bounds.Y + RootIndent)
            Else
                inner = bounds.Location
            End If
            For Each it In g.Items
                If it.Visibility = Utils.LayoutVisibility.Never AndAlso TypeOf it Is LayoutControlGroup Then Continue For
                Dim r = New Rectangle(inner.X + it.Location.X, inner.Y + it.Location.Y, it.Size.Width, it.Size.Height)
                Dim sub_ = TryCast(it, LayoutControlGroup)
                If sub_ IsNot Nothing Then Collect(sub_, r, False, all) Else all.Add((it, r)) : _parent(it) = g
            Next
        End Sub

        ' A coordinate inside the largest stretchable item, outside every fixed-size item.
        Private Shared Function SplitAt(spans As List(Of (A As Integer, B As Integer, Fixed As Boolean))) As Integer
            Dim free = spans.Where(Function(s) Not s.Fixed).OrderByDescending(Function(s) s.B - s.A).ToList()
            If free.Count = 0 Then Return Integer.MaxValue
            Dim best = free(0)
            Dim cur = best.A, gap = -1, at = (best.A + best.B) \ 2
            For Each f In spans.Where(Function(s) s.Fixed AndAlso s.B > best.A AndAlso s.A < best.B).OrderBy(Function(s) s.A)
                If f.A - cur > gap Then gap = f.A - cur : at = (cur + f.A) \ 2
                cur = Math.Max(cur, f.B)
            Next
            If best.B - cur > gap Then at = (cur + best.B) \ 2
            Return at
        End Function

        ' Labels of one group share the width of the widest (at least TextSize), so the controls line up.
        Private Function LabelWidth(g As LayoutControlGroup) As Integer
            Return g.Items.OfType(Of LayoutControlItem).Where(Function(i) i.TextVisible AndAlso Not String.IsNullOrEmpty(i.Text) AndAlso i.Visibility <> Utils.LayoutVisibility.Never) _
                .Select(Function(i) Math.Max(i.TextSize.Width, TextRenderer.MeasureText(i.Text, Font).Width)).DefaultIfEmpty(0).Max()
        End Function

        Private Sub Arrange()
            If _init OrElse _busy OrElse _root Is Nothing Then Return
            _busy = True
            SuspendLayout()
            Try
                _parent.Clear()
                Dim all As New List(Of (Item As BaseLayoutItem, Bounds As Rectangle))
                Collect(_root, New Rectangle(Point.Empty, _root.Size), True, all)
                Dim leaves = all.Where(Function(x) Not TypeOf x.Item Is LayoutControlGroup).ToList()
                Dim xs = SplitAt(leaves.Select(Function(x) (x.Bounds.Left, x.Bounds.Right, x.Item.MaxSize.Width > 0 AndAlso x.Item.MaxSize.Width = x.Item.MinSize.Width)).ToList())
                Dim ys = SplitAt(leaves.Select(Function(x) (x.Bounds.Top, x.Bounds.Bottom, x.Item.MaxSize.Height > 0 AndAlso x.Item.MaxSize.Height = x.Item.MinSize.Height)).ToList())
                Dim dx = If(_root.Size.Width > 0, ClientSize.Width - _root.Size.Width, 0)
                Dim dy = If(_root.Size.Height > 0, ClientSize.Height - _root.Size.Height, 0)
                Dim fit = Function(r As Rectangle)
                              Dim l = If(r.Left > xs, r.Left + dx, r.Left), t = If(r.Top > ys, r.Top + dy, r.Top)
                              Dim rr = If(r.Right > xs, r.Right + dx, r.Right), b = If(r.Bottom > ys, r.Bottom + dy, r.Bottom)
                              Return New Rectangle(l, t, Math.Max(0, rr - l), Math.Max(0, b - t))
                          End Function

                _frames.Clear()
                For Each x In all
                    Dim g = TryCast(x.Item, LayoutControlGroup)
                    If g IsNot Nothing Then
                        If g IsNot _root AndAlso g.GroupBordersVisible Then _frames.Add((g, fit(x.Bounds)))
                        Continue For
                    End If
                    Dim item = TryCast(x.Item, LayoutControlItem)
                    If item Is Nothing OrElse item.Control Is Nothing Then Continue For
                    Dim ctl = item.Control
                    If ctl.Parent IsNot Me Then Controls.Add(ctl)
                    Dim r = fit(x.Bounds)
                    r.Inflate(-ItemPadding, -ItemPadding)
                    Dim shown = item.Visibility <> Utils.LayoutVisibility.Never
                    Dim lbl As Label = Nothing
                    _labels.TryGetValue(item, lbl)
                    If shown AndAlso item.TextVisible AndAlso Not String.IsNullOrEmpty(item.Text) Then
                        If lbl Is Nothing Then
                            lbl = New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
                            _labels(item) = lbl
                            Controls.Add(lbl)
                        End If
                        lbl.Text = item.Text
                        Dim w = LabelWidth(_parent(item))
                        lbl.Bounds = New Rectangle(r.X, r.Y, w, Math.Min(r.Height, 20))
                        lbl.Visible = True
                        r = New Rectangle(r.X + w + LabelGap, r.Y, Math.Max(0, r.Width - w - LabelGap), r.Height)
                    ElseIf lbl IsNot Nothing Then
                        lbl.Visible = False
                    End If
                    ' A label gets at least one line of text, or it shows nothing.
                    If TypeOf ctl Is Label Then r.Height = Math.Max(r.Height, ctl.PreferredSize.Height)
                    ctl.Bounds = r
                    ctl.Visible = shown
                Next
            Finally
                ResumeLayout(False)
                _busy = False
            End Try
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each f In _frames
                Dim r = f.Bounds
                r.Inflate(-ItemPadding, -ItemPadding)
                ControlPaint.DrawBorder(e.Graphics, r, SystemColors.ControlDark, ButtonBorderStyle.Solid)
                If f.Group.TextVisible AndAlso Not String.IsNullOrEmpty(f.Group.Text) Then
                    Using bold As New Font(Font, FontStyle.Bold)
                        TextRenderer.DrawText(e.Graphics, f.Group.Text, bold, New Point(r.X + 8, r.Y + 7), ForeColor)
                    End Using
                End If
            Next
        End Sub
    End Class

End Namespace
