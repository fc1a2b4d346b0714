' Stand-in for DevExpress WinForms, written from the program's calls: shared helper types
' (DevExpress.Utils, DevExpress.Utils.Menu, DevExpress.Data).

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum FormatType
        None
        Numeric
    End Enum

    Public Enum EditorShowMode
        [Default]
        Click
    End Enum

    ''' <summary>Display format of a grid column; FormatString becomes the cell format.</summary>
    Public Class FormatInfo
        Public Property FormatString As String = ""
        Public Property FormatType As FormatType = FormatType.None
    End Class

    ''' <summary>Row look that a RowStyle handler may change.</summary>
    Public Class AppearanceObject
        Public Property BackColor As Color = Color.Empty
    End Class

    ''' <summary>Rows and fields of a data source (a list, a BindingSource, a DataTable...).</summary>
    Friend Module DataSourceHelper
        Function GetList(dataSource As Object) As IList
            If TypeOf dataSource Is IListSource Then Return DirectCast(dataSource, IListSource).GetList()
            Return TryCast(dataSource, IList)
        End Function

        Function GetItemProperties(list As IList) As PropertyDescriptorCollection
            If TypeOf list Is ITypedList Then Return DirectCast(list, ITypedList).GetItemProperties(Nothing)
            If list IsNot Nothing AndAlso list.Count > 0 Then Return TypeDescriptor.GetProperties(list(0))
            Return Nothing
        End Function
    End Module

    Public Class ToolTipItem
        Public Property Text As String = ""
    End Class

    ''' <summary>A tooltip made of items; a SimpleButton shows their texts, one a line.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of ToolTipItem)

        Friend Function GetText() As String
            Return String.Join(Environment.NewLine, Items.Select(Function(i) i.Text))
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Menu

    ''' <summary>One entry of a popup menu; the click handler gets the item as sender.</summary>
    Public Class DXMenuItem
        Public Property Caption As String
        Public Event Click As EventHandler

        Public Sub New(caption As String, click As EventHandler)
            Me.Caption = caption
            If click IsNot Nothing Then AddHandler Me.Click, click
        End Sub

        Friend Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class DXPopupMenu
        Public ReadOnly Property Items As New List(Of DXMenuItem)
    End Class

End Namespace

Namespace DevExpress.Data

    Public Enum SummaryItemType
        Count
    End Enum

End Namespace
