''' <summary>
''' Organizačná štruktúra: strom pracovných postov podľa nadriadeného postu.
''' </summary>
Public Class F_OrgStrukt
    Inherits Form

    Private ReadOnly strom As New TreeView()

    Public Sub New()
        ' F_PracPost obnovuje volajúce okno podľa jeho mena.
        Name = "F_OrgStrukt"
        Text = "Organizačná štruktúra"
        Size = New Size(600, 600)
        strom.Dock = DockStyle.Fill
        strom.HideSelection = False
        Dim novy = New Button With {.Text = "Nový post", .AutoSize = True}
        Dim tlacidla = New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 38}
        tlacidla.Controls.Add(novy)
        Controls.Add(strom)
        Controls.Add(tlacidla)
        AddHandler novy.Click, AddressOf NovyPost
        ' The double-clicked node's Tag holds its DataRow, so the post key is read from there.
        ' Otvor then sets ObnovitZoznam and shows the window modelessly.
        AddHandler strom.NodeMouseDoubleClick, Sub(sender, e) Otvor(New F_PracPost(Me) With {.KodPracPost = CType(e.Node.Tag, DataRow)("KodPracPost")})
        ' The first build happens on Load, with no post to select.
        AddHandler Load, Sub() ObnovitPracPosty(Nothing)
    End Sub

    ''' <summary>
    ''' Znovu zostaví strom a vyberie post kodPracPost.
    ''' </summary>
    Public Sub ObnovitPracPosty(ByVal kodPracPost As Object)
        ' The posts are read from the database on every rebuild, not taken from
        ' ParamProg.PracPosty.
        Dim posty = C_ParamProg.NacitajTabulku("SELECT KodPracPost, PracPost, NadrPost, KodOdd, KodDiv FROM T_PracPosty ORDER BY PracPost")
        ' All nodes are created before any linking, keyed by KodPracPost. A child can then be
        ' attached to its superior whichever of the two comes first in name order.
        Dim uzly As New Dictionary(Of Integer, TreeNode)
        For Each post As DataRow In posty.Rows
            uzly(CInt(post("KodPracPost"))) = New TreeNode(CStr(post("PracPost"))) With {.Tag = post}
        Next
        ' BeginUpdate and EndUpdate stop the tree from repainting after each added node.
        strom.BeginUpdate()
        strom.Nodes.Clear()
        For Each post As DataRow In posty.Rows
            ' Post bez nadriadeného je koreň stromu.
            If Not post.IsNull("NadrPost") AndAlso uzly.ContainsKey(CInt(post("NadrPost"))) Then
                uzly(CInt(post("NadrPost"))).Nodes.Add(uzly(CInt(post("KodPracPost"))))
            Else
                strom.Nodes.Add(uzly(CInt(post("KodPracPost"))))
            End If
        Next
        strom.ExpandAll()
        strom.EndUpdate()
        ' Nothing, DBNull or a blank key selects nothing (see prazdna), and so does a key that is
        ' no longer in the table.
        If Not prazdna(kodPracPost) AndAlso uzly.ContainsKey(CInt(kodPracPost)) Then strom.SelectedNode = uzly(CInt(kodPracPost))
    End Sub

    ''' <summary>
    ''' Nový post s oddelením a divíziou postu vybraného v strome.
    ''' </summary>
    Private Sub NovyPost(sender As Object, e As EventArgs)
        ' n = 1 is set for a new post, as in F_PracPosty.Otvor; its meaning is defined by
        ' F_PracPost.
        Dim frm = New F_PracPost(Me) With {.n = 1}
        If strom.SelectedNode IsNot Nothing Then
            Dim post = CType(strom.SelectedNode.Tag, DataRow)
            ' With no node selected, KodOdd and KodDiv are left unset.
            frm.KodOdd = post("KodOdd")
            frm.KodDiv = post("KodDiv")
        End If
        Otvor(frm)
    End Sub

    Private Sub Otvor(ByVal frm As F_PracPost)
        frm.ObnovitZoznam = True
        frm.Show()
    End Sub

End Class
