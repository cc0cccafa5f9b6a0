' Builds the output file name shown in tbImOutFN from the input name, prefix, size tag, processing
' tag and suffix. It also lets the user pick a prefix folder and runs batch processing or copying
' of files dropped on the form. procDragDrop puts each dropped file into tbImInFN and then reads
' tbImOutFN as that file's target, so the naming rules in notate_imoutfn decide where each result
' is saved or copied. The calls share three flags: imrPROCSTOP is set by the stop button and
' polled through imrProcStopFunc, autoimdragdrop is True while a batch runs, and
' imrFileNameDialogOpen is True while the folder dialog is shown, which refuses drops.
Option Strict Off
Option Explicit On

Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    Private Function notate_imoutfn() As String
        ' When exit_notate_imoutfn is True, the function returns at once and tbImOutFN keeps its
        ' current text.
        If (exit_notate_imoutfn = True) Then Exit Function

        Dim im_shortname, infn, outfn, outpn, ext_im_sn As String
        Dim im_shortnameleft, currentfolder As String
        Dim tmppn, i_Colon As Integer

        Dim wid, hei As Integer
        Dim wout, hout As Integer
        Dim wh_valid As Boolean

        Dim exename As String

        'get input image name
        infn = tbImInFN.Text

        ' fnim2wh is given wid and hei for the input image; the name it returns here is
        ' overwritten below and not used.
        exename = imrModule.fnim2wh(infn, wid, hei)

        ' getwhout derives the output size from the input size and the current settings. Only when
        ' it reports a valid size is a mode letter and size tag added to the working copy of the
        ' input name.
        wh_valid = imrModule.getwhout(wid, hei, wout, hout)
        ' For example, "C:\pics\a.JPG" with Reduce checked and a 640x480 output becomes
        ' "C:\pics\ar640x480.jpg". The letter is r for reduce, s for subsampling and c otherwise,
        ' and the extension is lower-cased. A name without an extension just gets the tag
        ' appended.
        If wh_valid = True Then
            exename = imrfnstrModule.fnExtension(infn)
            If exename = "" Then
                If rbReduce.Checked Then
                    infn = infn & "r"
                ElseIf rbSubsampling.Checked Then
                    infn = infn & "s"
                Else
                    infn = infn & "c"
                End If

                infn = infn & CStr(wout) + "x" + CStr(hout)
            Else
                ' outpn serves only as a scratch holder for the name without its extension; its
                ' value is replaced in the drag-drop code.
                outpn = imrfnstrModule.fnDelExtension(infn)
                If rbReduce.Checked Then
                    infn = outpn & "r"
                ElseIf rbSubsampling.Checked Then
                    infn = outpn & "s"
                Else
                    infn = outpn & "c"
                End If
                infn = infn & CStr(wout) + "x" + CStr(hout) & "." & LCase(exename)
            End If
        End If

        ' outfn starts as the prefix text. In the path branch it stays the leading part of the
        ' result; in the other branch it is rebuilt from the folder.
        outfn = tbPrefix.Text

        ' The prefix is already a folder path when it starts with a drive ("C:\" at position 2) or
        ' with "\\" or "/". Otherwise the folder is taken from the input name and the prefix is used only
        ' as a name part.
        If InStr(1, outfn, ":\") = 2 Or InStr(1, outfn, "\\") = 1 Or Microsoft.VisualBasic.Left(outfn, 1) = "/" Then
            ' The folder comes from the prefix itself, and the input's short name is later
            ' appended after it.
            currentfolder = fnPathOnly(outfn)
            ' A colon past position 2 means the name is not a drive path, so the short name is the
            ' text after that colon.
            i_Colon = InStr(infn, ":")
            If i_Colon > 2 Then
                im_shortname = Microsoft.VisualBasic.Right(infn, Len(infn) - i_Colon)
            Else
                im_shortname = fnDelExtension(infn)
            End If
            ' fnOnly strips any folder part, so only the bare name follows the prefix.
            im_shortname = fnOnly(im_shortname)
        Else
            If InStr(1, infn, ":\") = 2 Then
                currentfolder = fnPathOnly(infn)
                ' A three-character drive root such as "C:\" is cut to "C:", so the join below
                ' adds a single separator.
                If Len(currentfolder) = 3 Then currentfolder = Microsoft.VisualBasic.Left(currentfolder, 2)
                im_shortname = fnDelExtension(infn)
                im_shortname = fnOnly(im_shortname)
            ElseIf InStr(1, infn, "\\") = 1 Or Microsoft.VisualBasic.Left(infn, 1) = "/" Then
                currentfolder = fnPathOnly(infn)
                im_shortname = fnDelExtension(infn)
                im_shortname = fnOnly(im_shortname)
            Else
                'get input image name
                currentfolder = picname2fullpath(infn)
                ' picname2fullpath resolves a name that has no drive or "\\" start. If it returns
                ' an empty string, the function exits and tbImOutFN is not updated.
                If currentfolder = "" Then
                    Exit Function
                Else
                    ' When the name has no colon, i_Colon is 0 and Right returns the whole name as
                    ' the short name.
                    i_Colon = InStr(1, infn, ":")
                    currentfolder = fnPathOnly(currentfolder)
                    im_shortname = Microsoft.VisualBasic.Right(infn, Len(infn) - i_Colon)
                End If
            End If

            ' A "/" path is joined with "/", which GDI+ saving needs.
            outfn = currentfolder + IIf(Microsoft.VisualBasic.Left(currentfolder, 1) = "/", "/", "\") & tbPrefix.Text
        End If

        ' With the input-name box unchecked, every input gives the same base name; procDragDrop
        ' therefore refuses batches unless this box or the suffix number is checked.
        If cbImInFn.Checked Then outfn = outfn & im_shortname

        ' The tag records the processing settings. For example, CGAIN with level 3, its check box
        ' on, gray gain 5, edge 2, edge box off and noise 0 adds "CG3drG5E2".
        If cbProcTag.Checked Then
            Select Case imProcType
                Case IPTYPE.CGAIN
                    outfn = outfn & "CG" & Format(ipp.nudproclevel, "0")
                    If ipp.cbproclevel Then outfn = outfn & "dr"
                    outfn = outfn & "G" & Format(ipp.nudgraygainctrl, "0")
                    outfn = outfn & "E" & Format(ipp.nudedgelevel, "0")
                    If ipp.cbedgelevel Then outfn = outfn & "w"
                    If nudNoiseDel.Value > 0 Then outfn = outfn & "n" & CStr(nudNoiseDel.Value)
                Case IPTYPE.OUTLINE
                    outfn = outfn & "OL" & Format(ipp.nudproclevel, "0")
                    If ipp.cbproclevel Then outfn = outfn & "c"
                    outfn = outfn & "E" & Format(ipp.nudedgelevel, "0")
                    If ipp.cbedgelevel Then outfn = outfn & "n"
                Case IPTYPE.WHITEBALANCE
                    ' White balance adds WBc for correction or WBe for effect, followed by the
                    ' colour temperature and K when a temperature is used (for example
                    ' "WBc5000K"). With no mode chosen, nothing is added.
                    If rbCorrection.Checked Then
                        If rbColorTemp.Checked Then
                            outfn = outfn & "WBc" + CStr(nudColorTemp.Value) + "K"
                        ElseIf rbWBPixels.Checked Then
                            outfn = outfn & "WBc"
                        End If
                    ElseIf rbEffect.Checked Then
                        If rbColorTemp.Checked Then
                            outfn = outfn & "WBe" + CStr(nudColorTemp.Value) + "K"
                        ElseIf rbWBPixels.Checked Then
                            outfn = outfn & "WBe"
                        End If
                    End If
                Case IPTYPE.FILECOPY
                    outfn = outfn & "FC"
            End Select
        End If

        outfn = outfn & tbSuffix.Text
        ' The suffix number is formatted with "0", so a value of 7 adds "7" with no padding.
        If cbSuffix.Checked Then
            outfn = outfn & Format(nudSuffix.Value, "0")
        End If

        ' For file copy, the output keeps the source extension so the copy stays the same type.
        ' The extension is taken from the loaded window's pathname when infn names an image in
        ' memory, otherwise from infn itself. No extension means none is added.
        If imProcType = IPTYPE.FILECOPY Then
            'tag for filecopy
            tmppn = fn2picmemid(infn)
            If tmppn >= 0 Then

                im_shortnameleft = PicshowNew(tmppn).pathname
                ext_im_sn = LCase(fnExtension(im_shortnameleft))
                If ext_im_sn <> "" Then
                    outfn = outfn & "." & ext_im_sn
                Else
                    outfn = outfn
                End If

            Else
                ext_im_sn = LCase(fnExtension(infn))
                If ext_im_sn <> "" Then
                    outfn = outfn & "." & ext_im_sn
                Else
                    outfn = outfn
                End If
            End If
        End If

        ' If no name part was added, the result is just the folder and a separator, so a fixed
        ' placeholder name is used instead of a bare folder path.
        If currentfolder = "" Then
        ElseIf outfn = currentfolder & "\" Then
            outfn = outfn & "NoSelectedName"
        End If

        ' Writing tbImOutFN is the function's visible result; procDragDrop reads this box right
        ' after setting the input name.
        tbImOutFN.Text = outfn
    End Function

    Private Sub btnPrefix_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrefix.Click
        Dim tmpfn, nfn As String
        Dim wid, hei, i_mempos As Integer

        ' The folder dialog starts from the prefix when it is already a drive or "\\" path.
        ' Otherwise it starts from the input image's file, or from lastOKpath_in when the input is
        ' not a readable image.
        tmpfn = tbPrefix.Text
        If InStr(tmpfn, ":\") = 2 Or InStr(tmpfn, "\\") = 1 Then
            tmpfn = tmpfn
        Else
            tmpfn = tbImInFN.Text
            ' A non-negative result from fn2picmemid means the input names a loaded image, whose
            ' pathname gives its real location.
            i_mempos = imrModule.fn2picmemid(tmpfn)
            If i_mempos >= 0 Then
                tmpfn = PicshowNew(i_mempos).pathname
            Else
                nfn = imrModule.fnim2wh(tmpfn, wid, hei)
                ' An input with a positive width and height is treated as an image file path and
                ' kept as the start point.
                If hei > 0 And wid > 0 Then
                Else
                    tmpfn = curImdisp.lastOKpath_in
                End If
            End If
        End If

        If cultureCur = "ja-JP" Then
            FolderBrowserDialog1.Description = " 出力ファイル名の「接頭語」をフォルダ名として選択"
        Else
            FolderBrowserDialog1.Description = " Select a File Path as the Prefix"
        End If

        ' fncheckthepath results of -1 or above accept tmpfn as the start folder; lower results
        ' fall back to the last path that worked.
        i_mempos = fncheckthepath(tmpfn)
        If i_mempos >= -1 Then
            FolderBrowserDialog1.SelectedPath = fnCorrectDirNameOnly_woyen(tmpfn)
        Else
            FolderBrowserDialog1.SelectedPath = fnCorrectDirNameOnly_woyen(curImdisp.lastOKpath_in)
        End If
        ' The flag stays True while the dialog is modal, so procDragDrop refuses drops during that
        ' time.
        imrFileNameDialogOpen = True
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The trailing separator ("\" or "/") lets notate_imoutfn recognise the prefix as a folder path.
            tbPrefix.Text = FolderBrowserDialog1.SelectedPath & IO.Path.DirectorySeparatorChar
        End If
        imrFileNameDialogOpen = False
    End Sub

    Private Sub cbImOutSave_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbImOutSave.CheckedChanged
        ' Toggling saving refreshes the format controls through setDDImFormatControl.
        setDDImFormatControl()
    End Sub

    Private Sub btnStopDragDropProc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopDragDropProc.Click
        ' The stop request is only a flag. The running batch sees it at its next imrProcStopFunc
        ' check, so the current step finishes first.
        If autoimdragdrop Then
            imrPROCSTOP = True
        Else
            If cultureCur = "ja-JP" Then
                myMsgBox("ドラッグ・アンド・ドロップによる処理中ではありません。" & vbNewLine & _
                         "ドラッグ・アンド・ドロップによる処理中の場合、" & vbNewLine & _
                         "各処理が終了後、処理を中止します。", _
                         MsgBoxStyle.OkOnly, "imr: ドロップ処理中止 ボタン")
            Else
                myMsgBox("Drag and Drop Process is not progressing." & vbNewLine & "During a drag and drop process, if the button is clicked, the process stops.", _
                         MsgBoxStyle.OkOnly, "imr: Stop Process Button")
            End If
        End If
    End Sub

#Region "DragDrop"
    ''' <summary>
    ''' Processes dropped files one by one in sorted order, using the current form settings for
    ''' every file. Files that are skipped, not saved or not copied are gathered in noprocfn and
    ''' shown in one message at the end. Errors for a single file skip to nextfile; stops and fatal
    ''' cases jump to DragDropEnd2.
    ''' </summary>
    Private Sub procDragDrop(ByRef fnData() As String)
        Dim i, n, imform, i_mempos2, ihei, iwid, im_quality As Integer
        Dim outext, outpn As String

        Dim cur_pi, infn, outfn As String

        Dim tmpcur As System.Windows.Forms.Cursor
        Dim noprocfn As String

        Dim issaved, is_proclevel_ok As Boolean
        Dim isrenamed As Integer
        Dim same_fn_action As FNSAME

        ' Drops are refused while btnPrefix's folder dialog has imrFileNameDialogOpen set.
        If imrFileNameDialogOpen Then
            If cultureCur = "ja-JP" Then
                myMsgBox("imagingriumのファイル入出力ウィンドウが開かれているときは、ドラッグ・ドロップはできません。", MsgBoxStyle.OkOnly, "imagingrium: procDragDrop() in imr")
            Else
                myMsgBox("If a file selection dialog box is open, the drag and drop process is not available.", MsgBoxStyle.OkOnly, "imagingrium: procDragDrop() in imr")
            End If
            Exit Sub
        End If

        ' With neither the input name nor a suffix number in the output name, every file would map
        ' to the same output name, so the batch is refused before anything runs.
        If cbImInFn.Checked = False And cbSuffix.Checked = False Then
            If cultureCur = "ja-JP" Then
                myMsgBox("出力ファイル名が同じになるため、" & vbNewLine & _
                         "出力ファイル名として、" & vbNewLine & _
                         "入力ファイル名、または、" & vbNewLine & _
                         "接尾番号を、選択してください。", _
                         MsgBoxStyle.OkOnly, "imr: DragDrop処理")
            Else
                myMsgBox("Since output image names will always be the same," & vbNewLine & "select the check box of Input Image Name or Suffix Number", _
                         MsgBoxStyle.OkOnly, "imr: Drag and Drop Process")
            End If
            Exit Sub
        End If

        ' A stop left over from an earlier batch is cleared here, so it cannot end this batch.
        imrPROCSTOP = False
        autoimdragdrop = True

        ' The display and save choices are copied once at the start, so the whole batch uses the
        ' same settings.
        autoimindisp = cbImInDisp.Checked
        autoimoutdisp = cbImOutDisp.Checked
        autoimsave = cbImOutSave.Checked

        Dim numproc As Integer 'パラメータから推定する各ファイルに対する処理数
        numproc = 0

        ' numproc counts the image windows each file may open: 1 for the input display, plus 1 if
        ' the result is shown or saved. It is tested against the 21-window limit below.
        If autoimindisp Then
            numproc = 1
        Else
            numproc = 0
        End If

        If autoimoutdisp Or autoimsave Then
            numproc += 1
        End If


        Dim numoffiles As Integer
        Dim sortfns() As String
        ' The sort works on a copy, so the order of fnData is left as passed while sortfns sets
        ' the processing order.
        numoffiles = fnData.Length
        ReDim sortfns(numoffiles - 1)

        For i = 0 To numoffiles - 1
            sortfns(i) = fnData(i)
        Next

        sortdatafileitems(sortfns, numoffiles)

        tmpcur = Me.Cursor
        ' The wait cursor is restored at DragDropEnd2, and also on the early exit for identical
        ' input and output names.
        Me.Cursor = Cursors.WaitCursor

        noprocfn = ""
        ' The same-name choice starts undefined and is asked at most once per batch, then reused
        ' for every later name clash.
        same_fn_action = FNSAME.NotDefined
        For i = 0 To numoffiles - 1
            If imrProcStopFunc(sortfns, i, numoffiles, noprocfn) Then Exit For  ' check imrPROCSTOP and exit the loop if True

            infn = sortfns(i)

            ' Files with the LIC extension are handed to RenewLicenseDropDrag and are not
            ' processed as images.
            If UCase$(fnExtension(infn)) = "LIC" Then
                RenewLicenseDropDrag(infn)
            Else
                ' Setting the input box comes before reading tbImOutFN, because the output name is
                ' read as it stands after this assignment.
                tbImInFN.Text = infn
                outfn = UCase$(fnExtension(infn))
                outext = outfn
                ' outpn is the output name without an extension for image processing. For file
                ' copy it already carries the source extension added by notate_imoutfn.
                outpn = tbImOutFN.Text 'get output image name
                ' imform holds the save format code given to Save_Image. Each allowed output
                ' extension below sets its own value.
                imform = 16384

                Select Case imProcType
                    Case IPTYPE.CGAIN, IPTYPE.OUTLINE, IPTYPE.WHITEBALANCE

                        ' Files whose width or height is not positive are not readable images;
                        ' they are listed and skipped.
                        cur_pi = fnim2wh(infn, iwid, ihei)
                        If iwid > 0 And ihei > 0 Then
                            If autoimindisp Then
                                btnImInDisp_Click_pub()
                            End If
                        Else
                            If cultureCur = "ja-JP" Then
                                noprocfn = noprocfn & vbNewLine & "入力可能な画像ファイルではありません：  "
                                noprocfn = noprocfn & vbNewLine & infn & "  "
                            Else
                                noprocfn = noprocfn & vbNewLine & "File: " & infn
                                noprocfn = noprocfn & vbNewLine & " is not an operable image file."
                            End If
                            GoTo nextfile ' skip the current data item
                        End If

                        ' The output extension comes from the combo box. "INPUT" keeps the input's
                        ' upper-cased extension, so "a.png" is saved as PNG, and the extension is
                        ' appended in lower case.
                        outext = combDragDropOutFNExt.Text
                        If outext = "INPUT" Then outext = outfn
                        outpn = outpn & "." & LCase(outext)

                        ' Only GIF and JPG take their quality from nudImQuality.
                        Select Case outext
                            ' im_quality is -1 for formats saved without a quality value, and ICO
                            ' passes its own fixed value.
                            Case "BMP"
                                imform = 4096
                                im_quality = -1
                            Case "GIF"
                                imform = 8192
                                im_quality = CInt(nudImQuality.Value)
                            Case "ICO"
                                imform = 8192 + 4096
                                im_quality = 1001
                            Case "PNG"
                                imform = 16384 + 8192
                                im_quality = -1
                            Case "TIF"
                                imform = 16384 + 4096
                                im_quality = -1
                            Case "JPG"
                                imform = 16384
                                im_quality = CInt(nudImQuality.Value)
                            Case Else
                                If cultureCur = "ja-JP" Then
                                    noprocfn = noprocfn & vbNewLine & "拡張子が処理可能な画像ファイルでありません：  "
                                    noprocfn = noprocfn & vbNewLine & infn & "  "
                                Else
                                    noprocfn = noprocfn & vbNewLine & "The extension name of file: "
                                    noprocfn = noprocfn & vbNewLine & infn & vbNewLine & " is not one of operable images."
                                End If
                                GoTo nextfile  ' skip the current data item
                        End Select

                    ' File copy needs no size or format checks; the target name already holds the
                    ' source extension.
                    Case IPTYPE.FILECOPY
                        ' go to file copy routine
                    Case Else
                        myMsgBox("Programing Error: imProcType error", MsgBoxStyle.OkOnly, "imr: Error")
                        GoTo DragDropEnd2
                End Select

                ' Name clashes matter only when a file will be written, either by saving or by
                ' copying. An output name equal to the input name stops the whole batch at once
                ' instead of overwriting the source.
                If (IO.File.Exists(outpn) = True) And (autoimsave = True Or imProcType = IPTYPE.FILECOPY) Then
                    'If infn is the same as outpn
                    If infn = outpn Then
                        If cultureCur = "ja-JP" Then
                            myMsgBox("出力ファイル名は入力ファイル名と同じです", MsgBoxStyle.OkOnly, "imr: 出力ファイル名エラー")
                        Else
                            myMsgBox("The output image name is the same as the input image name.", MsgBoxStyle.OkOnly, "imr: Error of the output image name")
                        End If
                        Me.Cursor = tmpcur
                        autoimdragdrop = False
                        Exit Sub
                    End If

                    ' The dialog is shown only when more than one file remains. For example, with
                    ' 3 files a clash at i = 2 gives 3 - 2 = 1, so no dialog appears and the
                    ' action stays NotDefined.
                    If same_fn_action = FNSAME.NotDefined And numoffiles - i > 1 Then
                        frmDDSameFN.ShowDialog()
                        same_fn_action = frmDDSameFN.how2doSameFN
                    End If

                    ' OverWriteNo clears is_proclevel_ok, so a file that is only to be saved is
                    ' not processed at all. ProcEnd lists the current file and every later file
                    ' and ends the batch.
                    Select Case same_fn_action
                        Case FNSAME.OverWriteNo
                            is_proclevel_ok = False

                        Case FNSAME.ProcEnd
                            If cultureCur = "ja-JP" Then
                                noprocfn = noprocfn & vbNewLine & "処理を停止しました："
                            Else
                                noprocfn = noprocfn & vbNewLine & "The process stopped："
                            End If
                            cur_pi = sortfns(i)
                            noprocfn = noprocfn & vbNewLine & fnCorrectDirNameOnly_woyen(cur_pi) & "\" & "  "
                            noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                            For n = i + 1 To numoffiles - 1
                                cur_pi = sortfns(n)
                                noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                            Next
                            GoTo DragDropEnd2
                        Case FNSAME.NotDefined
                            is_proclevel_ok = True
                        Case FNSAME.AskAlways
                            is_proclevel_ok = True
                        Case FNSAME.OverWriteYes
                            is_proclevel_ok = True
                    End Select

                Else
                    ' Without a clash, every file may be processed and saved.
                    is_proclevel_ok = True
                End If

                Select Case imProcType

                    Case IPTYPE.CGAIN, IPTYPE.OUTLINE, IPTYPE.WHITEBALANCE

                        ' Each file may add numproc windows. For example, with 20 windows shown
                        ' and numproc 2, 20 + 2 = 22 > 21, so this file and the rest are listed
                        ' and the batch ends.
                        If numofshownpic() + numproc > 21 Then
                            If cultureCur = "ja-JP" Then
                                noprocfn = noprocfn & vbNewLine & "画像表示枠数の最大（" & CStr(21) & ")　を超えため（表示されている画像を削除してください）："
                            Else
                                If (numoffiles - 1) >= (i + 1) Then
                                    noprocfn = noprocfn & vbNewLine & "Because the maximum number of image windows（" & CStr(21) & ")　is attained, the following files were not processed："
                                Else
                                    noprocfn = noprocfn & vbNewLine & "Because the maximum number of image windows（" & CStr(21) & ")　is attained, the following file was not processed："
                                End If
                            End If
                            cur_pi = sortfns(i)
                            noprocfn = noprocfn & vbNewLine & fnCorrectDirNameOnly_woyen(cur_pi) & "\" & "  "
                            noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                            For n = i + 1 To numoffiles - 1
                                cur_pi = sortfns(n)
                                noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                            Next
                            GoTo DragDropEnd2
                        End If

                        ' The stop flag is checked again before the costly processing step, so a
                        ' stop that arrived during the input display takes effect here.
                        If imrProcStopFunc(sortfns, i, numoffiles, noprocfn) Then GoTo DragDropEnd2 ' check imrPROCSTOP and exit the loop if True

                        ' Processing runs if the result is to be shown, or if it is to be saved
                        ' and saving was not refused.
                        If autoimoutdisp Or (autoimsave And is_proclevel_ok) Then
                            ' Both sides must be above 8 pixels; smaller images are listed and
                            ' skipped.
                            If iwid > 8 And ihei > 8 Then

                                If autoimoutdisp Or autoimsave Then
                                    ' exe_improc returns the memory slot of the result window, or
                                    ' a negative value on failure, in which case the file is
                                    ' listed.
                                    i_mempos2 = exe_improc()
                                    If i_mempos2 < 0 Then noprocfn = noprocfn & vbNewLine & infn & "  "
                                End If

                                ' On a stop after processing, the result window is either shown or
                                ' fully closed and its slot cleared before leaving, so no hidden
                                ' window stays in PicshowNew.
                                If imrProcStopFunc(sortfns, i, numoffiles, noprocfn) Then ' check imrPROCSTOP and exit the loop if True
                                    If i_mempos2 >= 0 Then
                                        If autoimoutdisp Then
                                            PicshowNew(i_mempos2).Show()
                                        Else
                                            PicshowNew(i_mempos2).TerminatePicshowNew()
                                            PicshowNew(i_mempos2).Close()
                                            PicshowNew(i_mempos2) = Nothing
                                        End If
                                    End If
                                    GoTo DragDropEnd2
                                End If

                                ' Saving needs a result window. When the target exists, the
                                ' batch's same-name choice sets the overwrite flag: only
                                ' OverWriteYes passes True, and OverWriteNo saves nothing.
                                If autoimsave And i_mempos2 >= 0 Then
                                    If IO.File.Exists(outpn) = True Then
                                        Select Case same_fn_action
                                            Case FNSAME.AskAlways
                                                issaved = imSaveDragDrop(i_mempos2, outpn, imform, im_quality, False)
                                            Case FNSAME.OverWriteNo
                                                issaved = False
                                            Case FNSAME.OverWriteYes
                                                issaved = imSaveDragDrop(i_mempos2, outpn, imform, im_quality, True)
                                            Case FNSAME.ProcEnd
                                                GoTo DragDropEnd2
                                            Case FNSAME.NotDefined
                                                issaved = imSaveDragDrop(i_mempos2, outpn, imform, im_quality, False)
                                            Case Else
                                                issaved = False
                                        End Select
                                    Else
                                        ' A target that does not exist is written with the
                                        ' overwrite flag set.
                                        issaved = imSaveDragDrop(i_mempos2, outpn, imform, im_quality, True)
                                    End If

                                    If issaved = False Then
                                        If cultureCur = "ja-JP" Then
                                            noprocfn = noprocfn & vbNewLine & "以下のファイルは保存されませんでした：  "
                                        Else
                                            noprocfn = noprocfn & vbNewLine & "The following file(s) is(are) not saved: "
                                        End If
                                        noprocfn = noprocfn & vbNewLine & outpn
                                    End If
                                End If

                                ' Each result window is either shown or closed and released, so
                                ' the window count checked above only grows when results are
                                ' displayed.
                                If i_mempos2 >= 0 Then
                                    If autoimoutdisp Then
                                        PicshowNew(i_mempos2).Show()
                                    Else
                                        PicshowNew(i_mempos2).TerminatePicshowNew()
                                        PicshowNew(i_mempos2).Close()
                                        PicshowNew(i_mempos2) = Nothing
                                    End If
                                End If
                            Else
                                If cultureCur = "ja-JP" Then
                                    noprocfn = noprocfn & vbNewLine & "画像処理には、縦横サイズは、8画素以上必要です：  "
                                Else
                                    noprocfn = noprocfn & vbNewLine & "For the image processing, both of pixel width and pixel height must be larger or equal to 8 pixels: "
                                End If
                                noprocfn = noprocfn & vbNewLine & infn & "  "
                            End If
                        End If

                    Case IPTYPE.FILECOPY

                        ' Copy clashes follow the same batch choice as saves. The values -1 and -3
                        ' only mark that no copy was made.
                        If IO.File.Exists(outpn) = True Then

                            Select Case same_fn_action
                                Case FNSAME.AskAlways
                                    isrenamed = redir_rename(infn, outpn, False)
                                Case FNSAME.OverWriteNo
                                    isrenamed = -1
                                Case FNSAME.OverWriteYes
                                    isrenamed = redir_rename(infn, outpn, True)
                                Case FNSAME.ProcEnd
                                    If cultureCur = "ja-JP" Then
                                        noprocfn = noprocfn & vbNewLine & "処理を停止しました："
                                    Else
                                        noprocfn = noprocfn & vbNewLine & "The process stopped："
                                    End If
                                    cur_pi = sortfns(i)
                                    noprocfn = noprocfn & vbNewLine & fnCorrectDirNameOnly_woyen(cur_pi) & "\" & "  "
                                    noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                                    For n = i + 1 To numoffiles - 1
                                        cur_pi = sortfns(n)
                                        noprocfn = noprocfn & vbNewLine & " " & fnOnly(cur_pi)
                                    Next
                                    GoTo DragDropEnd2
                                Case Else
                                    isrenamed = -3
                            End Select

                        Else
                            ' redir_rename copies to a new target with overwrite allowed; a result
                            ' other than 0 is reported as not copied.
                            isrenamed = redir_rename(infn, outpn, True)
                        End If

                        If isrenamed <> 0 Then
                            If cultureCur = "ja-JP" Then
                                noprocfn = noprocfn & vbNewLine & "コピーされなかった入力ファイル：  "
                            Else
                                noprocfn = noprocfn & vbNewLine & "Input File(s) not copied: "
                            End If
                            noprocfn = noprocfn & vbNewLine & sortfns(i)
                        End If

                End Select
            End If
' Files that fail a check jump here and the loop moves on to the next file.
nextfile:
        Next i

' All stops, including ProcEnd, the window limit and the stop button, pass through here so the
' cursor is restored and the gathered list is reported.
DragDropEnd2:

        Me.Cursor = tmpcur
        sortfns = Nothing

        If noprocfn <> "" Then
            If cultureCur = "ja-JP" Then
                myMsgBox(noprocfn, MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox(noprocfn, MsgBoxStyle.OkOnly, APPNAME)
            End If
        End If

        ' Clearing the flag marks the batch as over, so the stop button shows its message instead
        ' of setting imrPROCSTOP.
        autoimdragdrop = False

    End Sub

    Private Function imrProcStopFunc(ByRef fns() As String, ByVal ifncur As Integer, ByVal numoffn As Integer, ByRef noprocfn As String) As Boolean
        ' DoEvents lets a pending stop-button click run, so imrPROCSTOP can change while the batch
        ' is busy. On a stop, the current file's folder is listed, then the current file and every
        ' remaining file by name.
        Application.DoEvents()

        Dim i As Integer
        If imrPROCSTOP Then

            noprocfn = noprocfn & vbNewLine & fnCorrectDirNameOnly_woyen(fns(ifncur)) & "\" & "  "
            For i = ifncur To numoffn - 1
                noprocfn = noprocfn & vbNewLine & " " & fnOnly(fns(i)) & "  "
            Next
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Saves the image held in PicshowNew slot picmemidout through Save_Image and returns its
    ''' result. The trimming flag is cleared before saving, and the wait cursor is shown only during
    ''' the save.
    ''' </summary>
    Private Function imSaveDragDrop(ByVal picmemidout As Integer, _
                        ByRef fnout As String, _
                        ByVal imform As Integer, ByVal im_quality As Integer, _
                        ByVal OWflag As Boolean) As Boolean


        Dim current_cursor As System.Windows.Forms.Cursor

        current_cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor

        With PicshowNew(picmemidout)
            .imTrimmingForSaveOrNewImON = False
            imSaveDragDrop = .Save_Image(fnout, imform, OWflag, im_quality)
        End With

        Me.Cursor = current_cursor

    End Function

    Private Sub Me_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        Dim txtdata, stringformatdata, unicodedata As String
        Dim istextdataok, isstringformatdatsaok, isunicodedataok As Boolean

        txtdata = e.ToString

        ' Only the FileDrop format decides the effect; the text formats read here do not change
        ' whether the drop is accepted.
        istextdataok = e.Data.GetDataPresent(DataFormats.Text)
        txtdata = e.Data.GetData(DataFormats.Text, True)

        isstringformatdatsaok = e.Data.GetDataPresent(DataFormats.StringFormat)
        stringformatdata = e.Data.GetData(DataFormats.StringFormat, True)

        isunicodedataok = e.Data.GetDataPresent(DataFormats.UnicodeText)
        unicodedata = e.Data.GetData(DataFormats.UnicodeText, True)

        ' check if FileDrop format is supplied
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Dropped files are accepted as a copy; drags without file paths get no effect, so
            ' Me_DragDrop runs only for file drops.
            e.Effect = DragDropEffects.Copy  ' Allow copy dnd

        Else
            e.Effect = DragDropEffects.None  ' Refuse text dnd
        End If

    End Sub

    Private Sub Me_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim strData() As String = e.Data.GetData(DataFormats.FileDrop, False)

        ' The FileDrop data is the array of dropped file paths, which procDragDrop sorts and
        ' processes in turn.
        procDragDrop(strData)

    End Sub
#End Region

    Private Sub imrAppExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imrAppExitToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
