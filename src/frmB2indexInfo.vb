''' <summary>
''' Fixes the form's frame and forwards each link click as a list of integers to F_KeyDownUp. Each
''' handler builds the same shape of list: 17, then 16, then one value that differs per link.
''' F_GetAllNodes is a standalone helper that flattens a TreeView node hierarchy into one list.
''' </summary>
Public Class frmB2indexInfo

    '--------------------------------------------------------------
    '　フォームロード時
    '--------------------------------------------------------------
    Private Sub frmB2indexInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '画面固定処理
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Fill only applies when the form is hosted inside a container as a child control; the
        ' form then sizes with that container instead of keeping its own bounds.
        Me.Dock = DockStyle.Fill
        Me.ControlBox = False

    End Sub
    'フォームアクティブ時
    Private Sub frmB2indexInfo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Refresh repaints at once. DoEvents then handles the queued window messages, so the
        ' redrawn form shows before this handler returns.
        Me.Refresh()
        Application.DoEvents()
    End Sub

    '全ノード取得
    Private Function F_GetAllNodes(ByVal Nodes As TreeNodeCollection) As ArrayList

        ' Nodes are collected depth-first in pre-order, each node before its descendants. For
        ' example, root A with children B (holding C) and D gives A, B, C, D.
        Dim t_List As New ArrayList
        For Each t_Node As TreeNode In Nodes
            t_List.Add(t_Node)
            ' GetNodeCount(False) counts only direct children, so leaves skip the recursive call.
            ' An empty collection yields an empty list.
            If 0 < t_Node.GetNodeCount(False) Then
                t_List.AddRange(F_GetAllNodes(t_Node.Nodes))
            End If
        Next

        Return t_List

    End Function


    '１．入力をクリック
    Private Sub Link_Input_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Input.LinkClicked
        ' Only the third value tells the links apart. Here it is 49, and each following link uses
        ' the next integer.
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(49)
        F_KeyDownUp(listKey)
    End Sub

    '1-1 入力ファイルをクリック
    Private Sub Link_inFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_inFile.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(50)
        F_KeyDownUp(listKey)
    End Sub

    '1-2 校正用ファイル
    Private Sub Link_Marker_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Marker.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(51)
        F_KeyDownUp(listKey)
    End Sub

    '２.編集
    Private Sub Link_EditInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Edit.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(52)
        F_KeyDownUp(listKey)
    End Sub

    '2-1 データ編集
    Private Sub Link_IndexEdit_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_IndexEdit.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(53)
        F_KeyDownUp(listKey)
    End Sub

    '2-2 索引情報書戻し
    Private Sub Link_Back_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_Back.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(54)
        F_KeyDownUp(listKey)
    End Sub

    '3.出力
    Private Sub Link_OutInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_OutInfo.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(55)
        F_KeyDownUp(listKey)
    End Sub

    '3-1 タブ区切り
    Private Sub Link_TabFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_TabFile.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(56)
        F_KeyDownUp(listKey)
    End Sub

    '3-2 コマンド付き
    Private Sub Link_ComFile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Link_ComFile.LinkClicked
        Dim listKey As New List(Of Integer)
        listKey.Add(17)
        listKey.Add(16)
        listKey.Add(57)
        ' 57 closes the run from 49, one value per link in numbered order.
        F_KeyDownUp(listKey)
    End Sub
End Class
