''' <summary>
''' 進捗表示フォーム。frmMain の実行処理は New したものを PROGRESSopen / PROGRESSset で使い、
''' モジュール側は共有の g_frmProgressBar を F_PROGRESSopen / PROGRESSset / F_PROGRESSClose で使う。
''' 中止ボタンは g_gblnCancelFlag を立て、実行処理はそれを見て止まる。
''' </summary>
Public Class frmProgress

    '中止ボタン押下
    Private Sub Btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Cancel.Click
        ' Only the flag is set here; the form stays open, and the running work decides when to
        ' stop.
        g_gblnCancelFlag = True
    End Sub

    '表示文字列と最大値を設定する
    Public Sub PROGRESSopen(ByVal Caption As String, ByVal MaxValue As Integer)
        Lbl_Caption.Text = Caption
        ProBar.Maximum = MaxValue
        Me.Refresh()
        ' DoEvents lets the form repaint and lets a cancel click be handled while the caller keeps
        ' the UI thread busy.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    '一段階進める（最大値で止まる）
    Public Sub PROGRESSset()
        ' The guard keeps Value from passing Maximum, so extra calls leave the bar full.
        If ProBar.Value < ProBar.Maximum Then
            ProBar.Value = ProBar.Value + 1
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    '共有フォームを表示して最初から始める
    Public Sub F_PROGRESSopen(ByVal Caption As String, ByVal MaxValue As Integer)
        ' The shared form is reused after hiding, so Value is reset to make each run start from an
        ' empty bar.
        ProBar.Value = 0
        PROGRESSopen(Caption, MaxValue)
        Me.Show()
        g_ProgressVisible = True
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    '表示文字列を更新して一段階進める（Rtn = False のときの最大値は推定値なので、最大値で止まる）
    Public Sub F_PROGRESSset(ByVal Rtn As Boolean, ByVal Caption As String)
        ' The caption is written only when it differs, but the bar advances on every call.
        If Lbl_Caption.Text <> Caption Then
            Lbl_Caption.Text = Caption
        End If
        PROGRESSset()
    End Sub

    '共有フォームを隠す（破棄はしない）
    Public Sub F_PROGRESSClose()
        If Me.Visible = True Then
            Me.Hide()
        End If
        ' The flag is cleared even when the form was already hidden.
        g_ProgressVisible = False
    End Sub

End Class
