' Stand-in for DevExpress WinForms, written from the program's calls: tab control on the
' Windows Forms TabControl.

Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _pending As XtraTabPage

        ''' <summary>The shown page; a page not added yet is selected once it is (at EndInit).</summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso Not TabPages.Contains(value) Then
                    _pending = value
                Else
                    SelectedTab = value
                End If
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _pending IsNot Nothing AndAlso TabPages.Contains(_pending) Then SelectedTab = _pending
            _pending = Nothing
        End Sub
    End Class

End Namespace
