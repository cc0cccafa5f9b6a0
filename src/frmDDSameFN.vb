''' <summary>
''' Asked once per drag-and-drop run when an output file already exists (procDragDrop). The
''' caller reads how2doSameFN after ShowDialog and uses it for every later clash of the run.
''' </summary>
Public Class frmDDSameFN

    ''' <summary>
    ''' The answer. The default instance is reused between runs, so Load resets it to ProcEnd: a
    ''' window closed without a choice stops the run rather than writing anything.
    ''' </summary>
    Friend how2doSameFN As FNSAME = FNSAME.NotDefined

    Private Sub frmDDSameFN_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        how2doSameFN = FNSAME.ProcEnd
        If cultureCur = "ja-JP" Then
            Me.Text = "imr: 出力ファイルが既にあります"
            lblQuestion.Text = "出力ファイルが既に存在します。この一括処理ではどうしますか？"
            btnOverWriteYes.Text = "すべて上書き(&O)"
            btnOverWriteNo.Text = "既存は飛ばす(&S)"
            btnAskAlways.Text = "毎回確認(&A)"
            btnProcEnd.Text = "中止(&T)"
        Else
            Me.Text = "imr: Output file exists"
            lblQuestion.Text = "The output file already exists. What to do for this batch?"
            btnOverWriteYes.Text = "Overwrite all(&O)"
            btnOverWriteNo.Text = "Skip existing(&S)"
            btnAskAlways.Text = "Ask each time(&A)"
            btnProcEnd.Text = "Stop(&T)"
        End If
    End Sub

    Private Sub btnOverWriteYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOverWriteYes.Click
        answer(FNSAME.OverWriteYes)
    End Sub

    Private Sub btnOverWriteNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOverWriteNo.Click
        answer(FNSAME.OverWriteNo)
    End Sub

    Private Sub btnAskAlways_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAskAlways.Click
        answer(FNSAME.AskAlways)
    End Sub

    Private Sub btnProcEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcEnd.Click
        answer(FNSAME.ProcEnd)
    End Sub

    Private Sub answer(ByVal how As FNSAME)
        how2doSameFN = how
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
