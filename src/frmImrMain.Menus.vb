' Menu and form-level handlers switch the main form between the colour gain, line drawing, white
' balance and file copy modes, and also handle deleting all image windows, saving the active
' image, license renewal and a few small form events. Each mode switch follows the same order. It
' raises exit_notate_imoutfn, rearranges and relabels the panels for cultureCur, and stores the
' shared ipp parameter block into the ipCur slot of the mode being left. It then sets imProcType,
' loads the new mode's slot into ipp and pushes those values into the controls. Last, it lowers
' the flag and calls notate_imoutfn and tbImFileInfo_write_no_arg. The save handlers act on the
' window that curImdisp.picmemid_act points to, and they check PicshowNewLoaded before touching
' PicshowNew.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.ComponentModel

Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Switches to colour gain mode, with the gain box and gray control shown and the edge group
    ''' used for edge enhancement. Only "ja-JP" gets the Japanese labels; every other culture gets
    ''' English.
    ''' </summary>
    Private Sub imrColGainCToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imrColGainCToolStripMenuItem.Click
        ' The flag stays raised while controls are moved and their values reassigned. It is
        ' cleared only just before the one explicit notate_imoutfn call at the end.
        exit_notate_imoutfn = True

        ' reset panels
        gbProcLevel.Visible = True
        gbCorrectionOrEffect.Visible = False
        gbWhiteBalance.Visible = False

        ' Both branches set the same controls, but some positions differ slightly because the
        ' Japanese and English labels are different widths.
        If cultureCur = "ja-JP" Then
            Me.Text = APPNAME & "  Ver." & APPVER & ":  色彩処理"
            btnExe.BackColor = Color.Pink
            btnExe.Text = "色彩" & vbCrLf & "処理実行"
            gbProcLevel.Text = "明るさと色の増幅"
            lblProcLevel.Text = "増幅度"
            cbProcLevel.Text = "コントラスト" & vbCrLf & "自動強調"
            lblGrayGainCtrl.Text = "灰色抑制"
            gbEdgeLevel.Text = "輪郭強調"
            lblEdgeLevel.Text = "強さ"
            cbEdgeLevel.Text = "太線輪郭強調"
            cbEdgeLevel.Left = 83 : cbEdgeLevel.Top = 10
            lblNoiseDel.Left = 82 : lblNoiseDel.Top = 27 : lblNoiseDel.Visible = True
            nudNoiseDel.Visible = True
            lblProcLevel.Left = 3 : lblProcLevel.Top = 21
            nudProcLevel.Left = 45 : nudProcLevel.Top = 17
            cbProcLevel.Left = 81 : cbProcLevel.Top = 15
            lblGrayGainCtrl.Left = 147 : lblGrayGainCtrl.Top = 10
            nudGrayGainCtrl.Left = 152 : nudGrayGainCtrl.Top = 21
        Else
            Me.Text = APPNAME & "  Ver." & APPVER & ":  Color Processing"
            btnExe.BackColor = Color.Pink
            btnExe.Text = "Execute Color" & vbCrLf & "Processing"
            gbProcLevel.Text = "Brightness and Color Saturation"
            lblProcLevel.Text = "Gaining"
            cbProcLevel.Text = "Auto-" & vbCrLf & "Contrast"
            lblGrayGainCtrl.Text = "Gray Ctrl"
            gbEdgeLevel.Text = "Edge Enhancement"
            lblEdgeLevel.Text = "Strength"
            cbEdgeLevel.Text = "Wide Edge Enh."
            cbEdgeLevel.Left = 83 : cbEdgeLevel.Top = 10
            lblNoiseDel.Left = 82 : lblNoiseDel.Top = 27 : lblNoiseDel.Visible = True
            nudNoiseDel.Visible = True
            lblProcLevel.Left = 1 : lblProcLevel.Top = 21
            nudProcLevel.Left = 45 : nudProcLevel.Top = 17
            cbProcLevel.Left = 81 : cbProcLevel.Top = 15
            lblGrayGainCtrl.Left = 140 : lblGrayGainCtrl.Top = 11
            nudGrayGainCtrl.Left = 146 : nudGrayGainCtrl.Top = 21
        End If
        lblProcLevel.Visible = True
        nudProcLevel.Visible = True
        lblGrayGainCtrl.Visible = True
        nudGrayGainCtrl.Visible = True
        gbEdgeLevel.Visible = True


        ' save ipp to previous ipp
        Select Case imProcType
            ' The current ipp is stored under the mode being left, which is why this must run
            ' before imProcType changes. White balance has no ipCur slot, so leaving it stores
            ' nothing and the parameters edited in the previous mode are simply reloaded.
            Case IPTYPE.CGAIN
                ipCur.cg = ipp
            Case IPTYPE.OUTLINE
                ipCur.ol = ipp
            Case IPTYPE.FILECOPY
                ipCur.fc = ipp
            Case IPTYPE.WHITEBALANCE
                ' can't be cover-buttoned.
        End Select


        ' change color gain ipp
        imProcType = IPTYPE.CGAIN
        ' From here on ipp holds the colour gain parameters until the next mode switch stores them
        ' back into ipCur.cg.
        ipp = ipCur.cg

        ' reflect ipp to each control
        nudProcLevel.Minimum = -100 : nudProcLevel.Maximum = 100 : nudProcLevel.Value = ipp.nudproclevel
        ' The Value was assigned above under a temporary -100..100 range, so a stored value
        ' outside this mode's range cannot make NumericUpDown throw. Narrowing the range
        ' afterwards clamps it instead. For example, a stored 5 is accepted and then becomes 3
        ' when Maximum drops to 3.
        nudProcLevel.Minimum = 0 : nudProcLevel.Maximum = 3
        cbProcLevel.Checked = ipp.cbproclevel
        ' This box's range is not widened first, so the stored nudgraygainctrl must already lie
        ' within the range the control has.
        nudGrayGainCtrl.Value = ipp.nudgraygainctrl
        nudEdgeLevel.Minimum = -100 : nudEdgeLevel.Maximum = 100 : nudEdgeLevel.Value = ipp.nudedgelevel
        nudEdgeLevel.Minimum = 0 : nudEdgeLevel.Maximum = 4
        cbEdgeLevel.Checked = ipp.cbedgelevel

        ' The stop button goes back to its saved position, because File Copy mode moves it next to
        ' gbProcLevel.
        btnStopDragDropProc.Left = btnStopDragDropProcPos.X
        btnStopDragDropProc.Top = btnStopDragDropProcPos.Y

        ' The form is trimmed to 15 px past the image size limit group, which is the right-most
        ' panel in this mode.
        Me.Width = gbImSizeLimit.Left + gbImSizeLimit.Width + 15


        ' The flag is lowered before the call so that the notation is done once, using the final
        ' mode and parameters.
        exit_notate_imoutfn = False
        notate_imoutfn()

        tbImFileInfo_write_no_arg()
    End Sub

    Private Sub imrOutLineLToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imrOutLineLToolStripMenuItem.Click
        imrOutLineWin()
    End Sub
    ''' <summary>
    ''' Line drawing mode reuses the gain box as line thickness and the edge group as edge strength
    ''' with a noise option, and it hides the noise box and the gray control.
    ''' </summary>
    Private Sub imrOutLineWin()
        exit_notate_imoutfn = True

        ' reset panels for imr modes
        gbProcLevel.Visible = True
        gbCorrectionOrEffect.Visible = False
        gbWhiteBalance.Visible = False


        If cultureCur = "ja-JP" Then
            Me.Text = APPNAME & "  Ver." & APPVER & ":  塗り絵原画作成"
            btnExe.BackColor = Color.SkyBlue
            btnExe.Text = "塗り絵" & vbCrLf & "原画作成"
            gbProcLevel.Text = "輪郭線の種類"
            lblProcLevel.Visible = True
            nudProcLevel.Visible = True
            lblProcLevel.Text = "線太さ"
            cbProcLevel.Text = "色付き" & vbCrLf & "輪郭線"
            gbEdgeLevel.Visible = True
            gbEdgeLevel.Text = "輪郭強調"
            lblEdgeLevel.Text = "強さ"
            cbEdgeLevel.Text = "ノイズ除去有"
            cbEdgeLevel.Top = 18 : cbEdgeLevel.Left = 90
            lblNoiseDel.Visible = False : nudNoiseDel.Visible = False
            lblProcLevel.Left = 28 : lblProcLevel.Top = 21
            nudProcLevel.Left = 72 : nudProcLevel.Top = 17
            cbProcLevel.Left = 120 : cbProcLevel.Top = 15
        Else
            Me.Text = APPNAME & "  Ver." & APPVER & ":  Line Drawing"
            btnExe.BackColor = Color.SkyBlue
            btnExe.Text = "Execute Line" & vbCrLf & "Drawing"
            gbProcLevel.Text = "Line Type"
            lblProcLevel.Visible = True
            nudProcLevel.Visible = True
            lblProcLevel.Text = "Thickness"
            cbProcLevel.Text = "Colored" & vbCrLf & "Lines"
            cbProcLevel.Top = 12
            gbEdgeLevel.Visible = True
            gbEdgeLevel.Text = "Edge Enhancement"
            lblEdgeLevel.Text = "Strength"
            cbEdgeLevel.Text = "Noise" & vbCrLf & "Reduction"
            cbEdgeLevel.Top = 12 : cbEdgeLevel.Left = 96
            lblNoiseDel.Visible = False : nudNoiseDel.Visible = False
            lblProcLevel.Left = 14 : lblProcLevel.Top = 21
            nudProcLevel.Left = 72 : nudProcLevel.Top = 17
            cbProcLevel.Left = 120 : cbProcLevel.Top = 15
        End If
        ' Gray control applies only to colour gain; hiding it here covers switches from that mode.
        lblGrayGainCtrl.Visible = False
        nudGrayGainCtrl.Visible = False

        ' save ipp to previous ipp
        Select Case imProcType
            Case IPTYPE.CGAIN
                ipCur.cg = ipp
            Case IPTYPE.OUTLINE
                ipCur.ol = ipp
            Case IPTYPE.FILECOPY
                ipCur.fc = ipp
            Case IPTYPE.WHITEBALANCE
                ' can't be cover-buttoned.
        End Select


        ' change outline ipp
        imProcType = IPTYPE.OUTLINE
        ipp = ipCur.ol

        ' reflect new ipp to all controls
        nudProcLevel.Minimum = -100 : nudProcLevel.Maximum = 100 : nudProcLevel.Value = ipp.nudproclevel
        ' Line drawing uses 1..3 for thickness and 1..5 for edge strength. A stored 0 passes under
        ' the wide range above and is raised to 1 when Minimum becomes 1.
        nudProcLevel.Minimum = 1 : nudProcLevel.Maximum = 3
        cbProcLevel.Checked = ipp.cbproclevel
        nudEdgeLevel.Minimum = -100 : nudEdgeLevel.Maximum = 100 : nudEdgeLevel.Value = ipp.nudedgelevel
        nudEdgeLevel.Minimum = 1 : nudEdgeLevel.Maximum = 5
        cbEdgeLevel.Checked = ipp.cbedgelevel

        btnStopDragDropProc.Left = btnStopDragDropProcPos.X
        btnStopDragDropProc.Top = btnStopDragDropProcPos.Y

        Me.Width = gbImSizeLimit.Left + gbImSizeLimit.Width + 15

        exit_notate_imoutfn = False
        notate_imoutfn()

        tbImFileInfo_write_no_arg()
    End Sub


    ''' <summary>
    ''' White balance mode hides the level and edge groups and shows the correction and white
    ''' balance groups. It does not load a new ipp, so ipp keeps the last mode's parameters.
    ''' </summary>
    Private Sub WhiteBalanceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WhiteBalanceToolStripMenuItem.Click
        exit_notate_imoutfn = True

        ' reset panels for imr modes
        gbProcLevel.Visible = False
        gbEdgeLevel.Visible = False
        gbCorrectionOrEffect.Visible = True
        gbWhiteBalance.Visible = True

        ' The colour temperature box's value is converted into the three channel variables, which
        ' setWB_lblcol then receives to update the swatch labels.
        Dim ctrlwbtem As Integer = imrcolorTemp2rgb(CInt(nudColorTemp.Value), rWBTem1024, gWBTem1024, bWBTem1024)
        setWB_lblcol(rWBTem1024, gWBTem1024, bWBTem1024)

        btnExe.BackColor = Color.White
        If cultureCur = "ja-JP" Then
            Me.Text = APPNAME & "  Ver." & APPVER & ":  ホワイトバランス"
            btnExe.Text = "ホワイトバ" & vbCrLf & "ランス実行"
            ' The two groups are placed at different offsets per language to fit beside the
            ' differently sized labels.
            gbCorrectionOrEffect.Left = 78 : gbCorrectionOrEffect.Top = 24
            gbWhiteBalance.Left = 138 : gbWhiteBalance.Top = 27
        Else
            Me.Text = APPNAME & "  Ver." & APPVER & ":  White Balance"
            btnExe.Text = "Execute White" & vbCrLf & "Balance"
            gbCorrectionOrEffect.Left = 90 : gbCorrectionOrEffect.Top = 24
            gbWhiteBalance.Left = 174 : gbWhiteBalance.Top = 27
        End If

        ' save ipp to previous ipp
        Select Case imProcType
            ' The previous mode's ipp is stored, but imProcType becomes WHITEBALANCE without any
            ' ipp reload.
            Case IPTYPE.CGAIN
                ipCur.cg = ipp
            Case IPTYPE.OUTLINE
                ipCur.ol = ipp
            Case IPTYPE.FILECOPY
                ipCur.fc = ipp
            Case IPTYPE.WHITEBALANCE
                ' can't be cover-buttoned.
        End Select


        ' change to white balance mode
        imProcType = IPTYPE.WHITEBALANCE

        btnStopDragDropProc.Left = btnStopDragDropProcPos.X
        btnStopDragDropProc.Top = btnStopDragDropProcPos.Y

        Me.Width = gbImSizeLimit.Left + gbImSizeLimit.Width + 15

        exit_notate_imoutfn = False
        notate_imoutfn()

        tbImFileInfo_write_no_arg()
    End Sub

    ''' <summary>
    ''' File copy mode keeps only gbProcLevel, with its checkbox reused as "delete original", and
    ''' hides the level boxes, the edge group and the gray control.
    ''' </summary>
    Private Sub FileCopyCToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileCopyCToolStripMenuItem.Click
        exit_notate_imoutfn = True

        ' reset panels, as white balance hides gbProcLevel
        gbProcLevel.Visible = True
        gbCorrectionOrEffect.Visible = False
        gbWhiteBalance.Visible = False

        If cultureCur = "ja-JP" Then
            Me.Text = APPNAME & "  Ver." & APPVER & ":  ファイルコピー"
            btnExe.BackColor = Color.Wheat
            btnExe.Text = "コピー" & vbCrLf & "実行"
            gbProcLevel.Text = "コピー後の処理"
            cbProcLevel.Text = "コピー元削除"
        Else
            Me.Text = APPNAME & "  Ver." & APPVER & ": File Copy"
            btnExe.BackColor = Color.Wheat
            btnExe.Text = "Exec" & vbCrLf & "Copy"
            gbProcLevel.Text = "Process After Copy"
            cbProcLevel.Text = "Delete Original"
        End If

        ' Only the checkbox of gbProcLevel is used here, so every numeric control in it is hidden.
        lblProcLevel.Visible = False
        nudProcLevel.Visible = False
        gbEdgeLevel.Visible = False
        lblGrayGainCtrl.Visible = False
        nudGrayGainCtrl.Visible = False

        ' save ipp to previous ipp
        Select Case imProcType
            Case IPTYPE.CGAIN
                ipCur.cg = ipp
            Case IPTYPE.OUTLINE
                ipCur.ol = ipp
            Case IPTYPE.FILECOPY
                ipCur.fc = ipp
            Case IPTYPE.WHITEBALANCE
                ' can't be cover-buttoned.
        End Select


        ' change file copy ipp
        imProcType = IPTYPE.FILECOPY
        ' Only cbproclevel is pushed to the controls; the hidden numeric boxes keep their values
        ' and their maxima from the previous mode.
        ipp = ipCur.fc
        ' File Copy keeps 0 in these hidden boxes; a minimum of 1 left by Line Drawing made Defaults throw.
        nudProcLevel.Minimum = 0 : nudEdgeLevel.Minimum = 0

        ' reflect new ipp to all controls
        cbProcLevel.Checked = ipp.cbproclevel

        ' With the other groups hidden, the stop button moves 20 px right of gbProcLevel and 14 px
        ' below its top.
        btnStopDragDropProc.Left = gbProcLevel.Left + gbProcLevel.Width + 20
        btnStopDragDropProc.Top = gbProcLevel.Top + 14

        ' The width follows gbImOut rather than gbImSizeLimit, because that is the edge used in
        ' this mode.
        Me.Width = gbImOut.Left + gbImOut.Width + 15

        exit_notate_imoutfn = False
        notate_imoutfn()

        tbImFileInfo_write_no_arg()
    End Sub

    ''' <summary>
    ''' Counts the loaded image windows, asks for confirmation showing displayed and minimized
    ''' counts, and then closes every loaded window.
    ''' </summary>
    Private Sub imrImDelDToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imrImDelDToolStripMenuItem.Click
        Dim i, j, k As Integer
        Dim m, n As Integer

        n = 0
        m = 0
        ' The loop runs 0 to PICSHOWMAX inclusive. A slot counts as an image only when
        ' PicshowNewLoaded is above zero.
        For j = 0 To PICSHOWMAX
            If PicshowNewLoaded(j) > 0 Then
                n = n + 1
                If PicshowNew(j).WindowState = FormWindowState.Minimized Then
                    m = m + 1
                End If
            End If
        Next j

        ' Displayed windows are loaded minus minimized: with 5 loaded and 2 minimized, the message
        ' shows 3 displayed and 2 minimized.
        i = n - m
        Dim msgan As Integer
        Dim msg, msgtitle As String
        Dim msgbtn As MsgBoxStyle
        If n > 0 Then
            If cultureCur = "ja-JP" Then
                msg = "すべての画像を消去してよろしいですか。" & _
                vbCrLf & vbCrLf & "表示されている画像数　: " & CStr(i) & _
                vbCrLf & "最小化されている画像数: " & CStr(m)
                msgbtn = MsgBoxStyle.OkCancel
                msgtitle = "imagingrium: 画像消去"
                msgan = myMsgBox(msg, msgbtn, msgtitle)
            Else
                msg = "Will you delete all of the images?" & _
                vbCrLf & vbCrLf & "The number of displayed images: " & CStr(i) & _
                vbCrLf & "The number of minimized images: " & CStr(m)
                msgbtn = MsgBoxStyle.OkCancel
                msgtitle = "imagingrium: Delete Images"
                msgan = myMsgBox(msg, msgbtn, msgtitle)
            End If
            ' Minimized windows are closed as well. Only OK closes anything; Cancel leaves every
            ' window open.
            If msgan = MsgBoxResult.Ok Then
                For k = 0 To PICSHOWMAX
                    If PicshowNewLoaded(k) > 0 Then
                        PicshowNew(k).Close()
                    End If
                Next k
            End If
        Else
            ' With no loaded windows, only an information box is shown.
            If cultureCur = "ja-JP" Then
                msg = "表示画像が存在しません。"
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imagingrium: 画像消去"
                myMsgBox(msg, msgbtn, msgtitle)
            Else
                msg = "There is no image to be deleted."
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imagingrium: Delete Images"
                myMsgBox(msg, msgbtn, msgtitle)
            End If
        End If
    End Sub

    Private Sub tbDpi_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbDpi.TextChanged

    End Sub

    ''' <summary>
    ''' Maximizing is not allowed: the form returns to Normal as soon as it is resized into the
    ''' maximized state.
    ''' </summary>
    Private Sub frmImrMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Maximized Then
            WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' All three radio buttons share this handler, so one click can fire it twice, once for the
    ''' button that loses its check and once for the button that gains it. Each run records
    ''' whichever button is checked at that moment.
    ''' </summary>
    Private Sub rbImSizeLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCenter.CheckedChanged, rbReduce.CheckedChanged, rbSubsampling.CheckedChanged
        If rbReduce.Checked Then
            imSizeLimitType = ISLTYPE.REDUCE
            ' The stored setting codes are 1 for center, 2 for reduce and 3 for subsampling. The
            ' checks are in the order reduce, subsampling, center.
            My.Settings.rbImSizeLimitChecked = 2
        ElseIf rbSubsampling.Checked Then
            imSizeLimitType = ISLTYPE.SUBSAMP
            My.Settings.rbImSizeLimitChecked = 3
        ElseIf rbCenter.Checked Then
            imSizeLimitType = ISLTYPE.CENTER
            My.Settings.rbImSizeLimitChecked = 1
        End If
        ' The notation is refreshed even when no button is checked and the type is unchanged.
        notate_imoutfn()
    End Sub

    Private Sub openManualToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles openManualToolStripMenuItem.Click
        frmImrBrowser.Show()
        ' The flag is set only after the browser form has been shown.
        frmImrBrowser.webbrowser1ON = True
    End Sub

    Private Sub AboutThisSoftwareToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutThisSoftwareToolStripMenuItem.Click
        ' The dialog is modal, so the main form waits until it closes.
        frmAboutImr.ShowDialog()
    End Sub

    ''' <summary>
    ''' Installs the dropped file fnin as the program's license. The current license is moved to a
    ''' backup name, and the dropped file's term is reported.
    ''' </summary>
    Private Sub RenewLicenseDropDrag(ByVal fnin As String)
        Dim lic_fin, lic_fbak, lic_fbk As String
        Dim findii As Integer
        ' The installed license lives in DirProgram under a fixed name. Its term, read through
        ' imrdllinit, picks the backup file name.
        lic_fin = DirProgram & "\imagingrium.lic"
        If File.Exists(lic_fin) Then
            lic_term_date = imrdllinit(lic_fin, cultureCur)
            ' Only a term above this fixed value counts as valid. Any other value makes the backup
            ' name the Error file name.
            If lic_term_date - 38949 > 0.0000000001 Then
                ' This exact value gets the NoTerm backup name. Any other valid term is written
                ' into the name as year, two-digit month and two-digit day.
                If Math.Abs(lic_term_date - 39397) < 0.0000000001 Then
                    lic_fbak = DirProgram & "\imagingriumNoTerm" & ".lic"
                Else
                    lic_fbak = DirProgram & "\imagingrium" & _
                        Date.FromOADate(lic_term_date).Year & _
                        Format(Date.FromOADate(lic_term_date).Month, "00") & _
                        Format(Date.FromOADate(lic_term_date).Day, "00") & _
                        ".lic"
                End If
                lic_fbk = lic_fbak

                ' Suffixes are tried from -1 upwards until a free name is found: if X.lic exists,
                ' X-1.lic is checked, then X-2.lic, and so on. If all 10000 exist, lic_fbak keeps
                ' the first name, and File.Move later throws into the Catch.
                For findii = 1 To 10000
                    If File.Exists(lic_fbk) Then
                        lic_fbk = fnDelExtension(lic_fbak) & "-" & findii & ".lic"
                    Else
                        lic_fbak = lic_fbk
                        Exit For
                    End If
                Next findii


            Else
                lic_fbak = DirProgram & "\imagingriumError.lic"
            End If


        Else
            ' With no installed license, an empty name tells the code below to skip the move.
            lic_fbak = ""
        End If

        ' lic_term_date now holds the dropped file's term, whether or not the copy below succeeds.
        lic_term_date = imrdllinit(fnin, cultureCur)
        If DebugImagingriumExe > 0 Then
            myMsgBox("fnin=" & fnin & vbCrLf & _
            "lic_term_date=" & CStr(lic_term_date), , APPNAME)
        End If

        ' A dropped file whose term is not above the threshold is ignored without any message.
        If lic_term_date - 38949 > 0.0000000001 Then
            cur_date = DateAndTime.Today.ToOADate
            Dim licok As Integer
            licok = imrLicenseComment(lic_term_date, cur_date)
            Dim msg, msg2 As String
            ' imrLicenseComment compares the term with today's OA date. A negative result skips
            ' the install and asks the user to check the file.
            If licok >= 0 Then
                Try
                    ' The old file must be moved away first, because File.Copy without overwrite
                    ' throws if lic_fin still exists.
                    If lic_fbak <> "" Then File.Move(lic_fin, lic_fbak)
                    File.Copy(fnin, lic_fin)
                    If Math.Abs(lic_term_date - 39397) < 0.0000000001 Then
                        If cultureCur = "ja-JP" Then
                            msg = "ライセンス期日： " & "無期限"
                        Else
                            msg = "License Termination: " & "No Limitation"
                        End If
                    Else
                        If cultureCur = "ja-JP" Then
                            msg = "ライセンス期日： " & Date.FromOADate(lic_term_date).Year & "年" & _
                            Date.FromOADate(lic_term_date).Month & "月" & Date.FromOADate(lic_term_date).Day & "日"
                        Else
                            ' The English date is written as the month name, then the day, comma
                            ' and year, using the month name of the current thread culture.
                            msg = "License Termination: " & Date.FromOADate(lic_term_date).ToString("MMMM") & " " & _
                            Date.FromOADate(lic_term_date).Day & ", " & Date.FromOADate(lic_term_date).Year
                        End If
                    End If

                    If cultureCur = "ja-JP" Then
                        msg2 = "ライセンスが更新されました" & vbCrLf & msg
                        myMsgBox(msg2, , "imagingrium")
                    Else
                        msg2 = "The license was renewed." & vbCrLf & msg
                        myMsgBox(msg2, , "imagingrium")
                    End If
                    ' Renewal clears the stored agreement flag, and the About dialog opens unless
                    ' it is already visible.
                    My.Settings.LicAgreeFlag = False
                    If Not frmAboutImr.Visible Then frmAboutImr.ShowDialog()

                Catch ex As Exception
                    ' A failed move or copy lands here. The old license may already have been
                    ' moved by then.
                    If cultureCur = "ja-JP" Then
                        msg2 = "ライセンス・ファイルが更新できませんでした"
                        myMsgBox(msg2, , "imagingriumライセンス更新エラー")
                    Else
                        msg2 = "The license was not renewed."
                        myMsgBox(msg2, , "imagingrium License Renewal Error")
                    End If
                End Try
            Else
                If cultureCur = "ja-JP" Then
                    msg2 = "ランセンス更新ファイルが正しいかチェックください"
                    myMsgBox(msg2, , "imagingriumライセンスファイル更新エラー")
                Else
                    msg2 = "Please check if the license file is proper."
                    myMsgBox(msg2, , "imagingrium License File Error")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows lblNoDir whenever the folder part of the output file name does not exist. The file
    ''' name itself is not checked.
    ''' </summary>
    Private Sub tbImOutFN_TextChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbImOutFN.TextChanged
        Dim vdir As String

        vdir = fnPathOnly(tbImOutFN.Text)
        If Directory.Exists(vdir) Then
            lblNoDir.Visible = False
        Else
            lblNoDir.Visible = True
        End If
    End Sub

    Private Sub lblNoDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNoDir.Click

    End Sub

    Private Sub JpegSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JpegSaveToolStripMenuItem.Click
        imSaveFromMenu(".jpg")
    End Sub

    Private Sub BmpSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BmpSaveToolStripMenuItem.Click
        imSaveFromMenu(".bmp")
    End Sub

    Private Sub GifSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GifSaveToolStripMenuItem.Click
        imSaveFromMenu(".gif")
    End Sub

    Private Sub IcoSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IcoSaveToolStripMenuItem.Click
        imSaveFromMenu(".ico")
    End Sub

    Private Sub PngSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PngSaveToolStripMenuItem.Click
        imSaveFromMenu(".png")
    End Sub

    Private Sub TifSaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TifSaveToolStripMenuItem.Click
        imSaveFromMenu(".tif")
    End Sub

    Private Sub JpegFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JpegFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".jpg")
    End Sub

    Private Sub BmpFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BmpFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".bmp")
    End Sub

    Private Sub GifFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GifFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".gif")
    End Sub

    Private Sub IcoFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IcoFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".ico")
    End Sub

    Private Sub PngFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PngFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".png")
    End Sub

    Private Sub TifFramingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TifFramingToolStripMenuItem.Click
        imSaveFramingFromMenu(".tif")
    End Sub

    ''' <summary>
    ''' Saves the whole active image in the format given by ext. The trimming flag is cleared first
    ''' so imSave does not crop.
    ''' </summary>
    Private Sub imSaveFromMenu(ByVal ext As String)
        ' A negative picmemid_act means no image is selected, which shows the message below.
        If curImdisp.picmemid_act >= 0 Then
            ' A selected but unloaded slot does nothing and shows no message.
            If PicshowNewLoaded(curImdisp.picmemid_act) > 0 Then
                PicshowNew(curImdisp.picmemid_act).imTrimmingForSaveOrNewImON = False
                PicshowNew(curImdisp.picmemid_act).imSave(ext)
            End If
        Else
            Dim msg As String
            Dim msgbtn As MsgBoxStyle
            Dim msgtitle As String
            If cultureCur = "ja-JP" Then
                msg = "画像が選択されていません"
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imr: 画像保存処理"
                myMsgBox(msg, msgbtn, msgtitle)
            Else
                msg = "Any image file is not selected."
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imr: Image Saving Process"
                myMsgBox(msg, msgbtn, msgtitle)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves only the framed region: imSave runs only when getxywhRect(True, 1) returns True, and a
    ''' False result skips the save without a message.
    ''' </summary>
    Private Sub imSaveFramingFromMenu(ByVal ext As String)
        If curImdisp.picmemid_act >= 0 Then
            If PicshowNewLoaded(curImdisp.picmemid_act) > 0 Then
                If PicshowNew(curImdisp.picmemid_act).getxywhRect(True, 1) Then
                    PicshowNew(curImdisp.picmemid_act).imTrimmingForSaveOrNewImON = True
                    PicshowNew(curImdisp.picmemid_act).imSave(ext)
                End If
            End If
        Else
            Dim msg As String
            Dim msgbtn As MsgBoxStyle
            Dim msgtitle As String
            If cultureCur = "ja-JP" Then
                msg = "画像が選択されていません"
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imr: 画像保存処理"
                myMsgBox(msg, msgbtn, msgtitle)
            Else
                msg = "Any image file is not selected."
                msgbtn = MsgBoxStyle.OkOnly
                msgtitle = "imr: Image Saving Process"
                myMsgBox(msg, msgbtn, msgtitle)
            End If
        End If
    End Sub


    Private Sub LanguagesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LanguagesToolStripMenuItem.Click
        With frmImrJporEn
            ' Centers the language dialog over the main form. For example, a Top of 100, a Height
            ' of 400 and a dialog height of 200 give 100 + 200 - 100 = 200. The Double results are
            ' rounded to whole pixels when assigned.
            .Top = Me.Top + Me.Height / 2 - .Height / 2
            .Left = Me.Left + Me.Width / 2 - .Width / 2
            .WindowState = FormWindowState.Normal
            .Visible = True
            .ShowInTaskbar = True
            .Activate()
        End With
    End Sub
End Class
