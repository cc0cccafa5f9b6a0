''' <summary>
''' A modal message box whose buttons follow MBStyle: OK only, OK and Cancel, or Yes and No.
''' OK_Button sets the positive DialogResult, while Cancel_Button and any other close set the
''' negative one through NegativeAns. retdone marks that a positive answer was chosen, so
''' FormClosing does not overwrite it. Load fills the captions, in Japanese when cultureCur is
''' ja-JP, then sizes and places the label and buttons.
''' </summary>
Public Class frmMsgDialog

    ''' <summary>
    ''' Only the low byte is matched against the styles. Any other value gets the OK-only layout,
    ''' and its answer is Ignore.
    ''' </summary>
    Public MBStyle As MsgBoxStyle    '  VbOKOnly, VbOKCancel, VbYesNo、Ignore
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim a As Integer
        ' Set first: on Mono setting DialogResult closes the modal form at once, and FormClosing
        ' would otherwise turn the answer into the negative one.
        retdone = True
        a = MBStyle And &HFF
        Select Case a
            Case MsgBoxStyle.OkOnly   ' 0
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Case MsgBoxStyle.OkCancel   ' 1
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Case MsgBoxStyle.YesNo  ' MsgBoxStyle.YesNo: Form.DialogResult.No constant is not available, though Message box using MsgBoxStyle.Yes returns Form.DialogResult.No constant value.
                Me.DialogResult = System.Windows.Forms.DialogResult.Yes
            Case Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Ignore
        End Select
        retdone = True
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' retdone stays False here, so FormClosing calls NegativeAns again and sets the same
        ' result.
        Call NegativeAns()
        Me.Close()
    End Sub
    Private Sub frmMsgDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Covers both the title-bar close and Cancel: unless a positive answer was chosen, the
        ' style's negative result is set.
        If (retdone <> True) Then
            Call NegativeAns()
        End If
    End Sub
    Private retdone As Boolean
    Private Sub NegativeAns()
        Dim a As Integer
        ' OK-only has no negative button, so dismissing it reports Ignore.
        a = MBStyle And &HFF
        Select Case a
            Case MsgBoxStyle.OkOnly
                Me.DialogResult = System.Windows.Forms.DialogResult.Ignore
            Case MsgBoxStyle.OkCancel
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Case MsgBoxStyle.YesNo ' MsgBoxStyle.YesNo: Form.DialogResult.No constant is not available, though Message box using MsgBoxStyle.Yes returns Form.DialogResult.No constant value.
                Me.DialogResult = System.Windows.Forms.DialogResult.No
            Case Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Ignore
        End Select
    End Sub

    Private Sub frmMsgDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset on each load, so an answer from an earlier showing is not carried over.
        retdone = False
        Select Case MBStyle And &HFF
            Case MsgBoxStyle.OkOnly
                OK_Button.Text = "OK(&O)"
                OK_Button.Visible = True
                Cancel_Button.Visible = False
            Case MsgBoxStyle.OkCancel
                If (cultureCur = "ja-JP") Then  ' 08/12/24
                    OK_Button.Text = "OK(&O)"
                    Cancel_Button.Text = "キャンセル(&C)"
                Else
                    OK_Button.Text = "OK(&O)"
                    Cancel_Button.Text = "Cancel(&C)"
                End If
                OK_Button.Visible = True
                Cancel_Button.Visible = True
            Case MsgBoxStyle.YesNo ' MsgBoxStyle.YesNo: Form.DialogResult.No constant is not available, though Message box using MsgBoxStyle.Yes returns Form.DialogResult.No constant value.
                If (cultureCur = "ja-JP") Then  ' 08/12/24
                    OK_Button.Text = "はい(&Y)"
                    Cancel_Button.Text = "いいえ(&N)"
                Else
                    OK_Button.Text = "Yes(&Y)"
                    Cancel_Button.Text = "No(&N)"
                End If
                OK_Button.Visible = True
                Cancel_Button.Visible = True
            Case Else
                MsgBox("The MsgBox style is not defined in myMsgBox()")
                OK_Button.Text = "OK(&O)"
                OK_Button.Visible = True
                Cancel_Button.Visible = False
        End Select

#If True Then
        ' The layout starts from height 64 and only grows. The width must cover the label plus 28,
        ' and half the width less 8 must fit each button plus 20. Example: a 75-pixel button needs
        ' a half of 95, so the width becomes at least 198.
        Me.Height = 64
        Dim halfWidth As Integer
        Label1.Left = 10
        If (Label1.Width + 28 > Me.Width) Then
            Me.Width = Label1.Width + 28
        End If

        halfWidth = (Me.Width - 8) / 2 '  8 = Margin of WIN
        If (halfWidth < Cancel_Button.Width + 20) Then
            Me.Width = (Cancel_Button.Width + 20) * 2 + 8
        End If
        halfWidth = (Me.Width - 8) / 2 '  8 = Margin of WIN
        If (halfWidth < OK_Button.Width + 20) Then
            Me.Width = (OK_Button.Width + 20) * 2 + 8
        End If

        Label1.Top = 10
        ' The height becomes the label height plus 84 when that is larger, and the buttons sit 10
        ' below the label.
        If (Label1.Height + 52 + 32 > Me.Height) Then
            Me.Height = Label1.Height + 52 + 32
        End If
        OK_Button.Top = Label1.Top + Label1.Height + 10
        Cancel_Button.Top = Label1.Top + Label1.Height + 10

        ' A low nibble of 0 means OK-only, so the single button is centred. Otherwise OK sits 10
        ' left of centre and Cancel 10 right.
        If (0 = (MBStyle And &HF)) Then
            OK_Button.Left = (Me.Width - OK_Button.Width) / 2
        Else
            OK_Button.Left = Me.Width / 2 - OK_Button.Width - 10
        End If
        Cancel_Button.Left = Me.Width / 2 + 10
#End If
    End Sub

End Class
