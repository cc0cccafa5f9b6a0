' Gives one image of the multi-image viewer a tool window for color replacement around a clicked
' pixel, single-pixel painting and resetting, two-click rectangles, fills and lines, and region
' operations with a target color, each limited to a region of interest (ROI). Clicks on the image
' reach doTranspColFunc, which acts according to transpColCase; the mode radio buttons set that
' value. The ROI lives in module fields: xRect2..hRect2 is the working region and the SSI fields
' are the saved one, and both are kept in step with four text boxes through
' setValuesofRect2Setting. Before pixels change, the code takes one whole-image snapshot into
' cbufpb2org and pushes the ROI into a three-slot ring that the Back button pops; painted pixels
' go into a separate 101-entry ring. When the edited box is index 0, each change is also written
' into cbuf(picmemid).
Option Strict Off
Option Explicit On
Imports System.Drawing.Imaging
Public Class frmTranspCol

    Dim picmemid As Integer 'この変数は、Showイベントではなく、Loadイベントで取得する。

    Public pb2id As Integer       '透過色にするピクチャーボックスのインデックスを意味する
    ''' <summary>
    ''' Display number of the image, read in Load and shown one-based in the title, so picnum 0
    ''' gives "IM01".
    ''' </summary>
    Dim picnum As Integer
    ''' <summary>
    ''' Current click mode. doTranspColFunc acts on it, and the two-click sequence switches it
    ''' between Rect2UL and Rect2LR.
    ''' </summary>
    Public transpColCase As TRACOL
    ''' <summary>
    ''' Mode that was active before the latest radio change. When a plain rectangle is finished,
    ''' Rect2LR re-checks Col2col, FillatClick or FillOriginalCol from it, and falls back to
    ''' FillatClick.
    ''' </summary>
    Public transpColCaseLast As TRACOL
    ''' <summary>
    ''' Two-click sub-mode (Rect, Fill or Line), kept in step with rbRect/rbFill/rbLine so the
    ''' choice comes back when rbClickTwice is picked again.
    ''' </summary>
    Public clicktwice As RECT2SET

    ''' <summary>
    ''' Channel selector passed to imrCol2Col as rgbp1m1: 0 from rbNop1, 1 from rbRp1, 2 from rbGp1,
    ''' 3 from rbBp1.
    ''' </summary>
    Private c2crgbp1m1 As Integer

    ''' <summary>
    ''' While True, tbxywhRect2_TextChanged returns at once. Code sets it around its own writes to
    ''' the four ROI text boxes so those writes don't feed back into setValuesofRect2Setting.
    ''' </summary>
    Private tbxywhRect2_exit As Boolean

    ''' <summary>
    ''' One undo slot: the pixel planes of a rectangle read from the pb2 image, the rectangle's
    ''' position and size, and the transparency color reported when it was read.
    ''' </summary>
    Public Structure CBUF1ROIDATA
        Dim buf As ARGBBUF
        Dim x As Integer
        Dim y As Integer
        Dim w As Integer
        Dim h As Integer
        Dim argbTransp As BGRACOL
    End Structure
    Private Const cbuf2roiMAX As Integer = 2
    ''' <summary>
    ''' The bound 2 gives three slots, 0 to 2, used as a ring.
    ''' </summary>
    Private cbuf2roi(cbuf2roiMAX) As CBUF1ROIDATA
    ''' <summary>
    ''' Number of slots that hold a usable backup. btnC2CBack does nothing while this is zero.
    ''' </summary>
    Private cbuf2roiCount As Integer
    ''' <summary>
    ''' Index of the newest backup. It starts at cbuf2roiMAX so that the first cbufpb2roiBackup call
    ''' wraps to slot 0.
    ''' </summary>
    Private cbuf2roiLast As Integer

    Private Const SAVEPIXCOLMAX As Integer = 100
    ''' <summary>
    ''' Ring of 101 single-pixel records (slots 0 to 100), each holding the color a pixel had before
    ''' SetPixelwTargetCol painted it.
    ''' </summary>
    Private savepixcol_pb2(SAVEPIXCOLMAX) As PIXCOL
    ''' <summary>
    ''' Index of the newest pixel record. It starts at 0, so the first record lands in slot 1.
    ''' </summary>
    Private savepixcol_pb2_last As Integer
    Private savepixcol_pb2_count As Integer

    ''' <summary>
    ''' Color used for painting, filling and replacing. Its rgb comes from settings or the color
    ''' dialog, and its alpha comes from nudAt.
    ''' </summary>
    Private TargetBGRA As BGRACOL

    ''' <summary>
    ''' Copy of the whole pb2 image taken by the first cbufpb2orgBackup call. ResetPixel and
    ''' btnInitImBack read from it.
    ''' </summary>
    Private cbufpb2org As ARGBBUF
    ''' <summary>
    ''' True once cbufpb2org holds a full copy. While it is True, later backup calls leave that
    ''' first snapshot alone until the form closes.
    ''' </summary>
    Private cbufpb2orgON As Boolean
    Private argbTranspPb2org As BGRACOL   'ピクチャーボックス2の透過色の値を記録する
    ''' <summary>
    ''' Transparency color the box had just before the latest col2col write-back.
    ''' </summary>
    Private argbTranspC2CBackup As BGRACOL
    Private rTransp, gTransp, bTransp As Integer
    Private pb2NoTranspcbuf As ARGBBUF

    ''' <summary>
    ''' Runs before the form is shown. It takes its image from the global index, localizes the
    ''' title, restores the target rgb and starts with the whole pb2 image as both the working ROI
    ''' and the saved ROI.
    ''' </summary>
    Private Sub frmTranspCol_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'このプログラムにおいて、メンバー変数picmemidは
        '編集対象の画像のindex（静止画像8枚表示なので0から7のいずれか）
        'を格納するメンバー変数である。
        '編集対象の画像をユーザーが指定するときに使われる。
        'このfrmTranspColを開く直前に設定しておく（TooStripMenuItem.Click）。

        picmemid = frmTranspCol_picmemid
        picnum = PicshowNew(picmemid).picnum

        If (cultureCur = "ja-JP") Then
            Me.Text = "画像" & Format(picnum + 1, "00") & ": 色変換／透過色指定"
            Me.rbClickTwice.Text = "2回クリックで指定"
        Else
            ' Example: picnum 4 is formatted as "05", which gives the title "IM05: Color
            ' Replacement" outside the Japanese culture.
            Me.Text = "IM" & Format(picnum + 1, "00") & ": Color Replacement"
            Me.rbClickTwice.Text = "Region of Interest (Click twice)"
        End If

        ' Red, green and blue come from saved settings, but alpha is taken from the nudAt
        ' control's current value.
        With TargetBGRA
            .r = My.Settings.nudRtValue
            .g = My.Settings.nudGtValue
            .b = My.Settings.nudBtValue
            .a = nudAt.Value
        End With
        Me.lblTargetColVal.Text = "rgb=(" & TargetBGRA.r & "," & TargetBGRA.g & "," & TargetBGRA.b & ")"
        ' The swatch is always drawn opaque (alpha 255), whatever the target alpha is.
        Me.lblTargetColRect.BackColor = Color.FromArgb(255, TargetBGRA.r, TargetBGRA.g, TargetBGRA.b)

        With PicshowNew(picmemid)
            Dim x1Rect2, y1Rect2, wRect2, hRect2 As Integer
            x1Rect2 = 0
            y1Rect2 = 0
            ' The initial ROI covers the whole pb2 image. It is written into the imrModule working
            ' fields and into the SSI saved copy.
            wRect2 = .pb2(pb2id).Image.Width
            hRect2 = .pb2(pb2id).Image.Height
            xRect2 = x1Rect2
            yRect2 = y1Rect2
            imrModule.wRect2 = wRect2
            imrModule.hRect2 = hRect2
            xRect2SSI = xRect2
            yRect2SSI = yRect2
            wRect2SSI = imrModule.wRect2
            hRect2SSI = imrModule.hRect2
            ' The guard is set before the text boxes are filled, so TextChanged does not call
            ' setValuesofRect2Setting during loading.
            tbxywhRect2_exit = True
            tbxRect2.Text = x1Rect2
            tbyRect2.Text = y1Rect2
            tbwRect2.Text = wRect2
            tbhRect2.Text = hRect2
        End With
        tbxywhRect2_exit = False

        ' Empty ring: count 0 and newest index at the top slot, so the next backup wraps to slot
        ' 0.
        cbuf2roiLast = cbuf2roiMAX
        cbuf2roiCount = 0

        c2crgbp1m1 = 0

        ' If this changes the check state, rbTranspCol_CheckedChanged runs and sets transpColCase.
        ' transpColCaseLast is then forced to FillatClick as the fallback mode.
        rbFillatClick.Checked = True
        transpColCaseLast = TRACOL.FillatClick
        clicktwice = RECT2SET.Rect

    End Sub

    ''' <summary>
    ''' Releases the snapshot and undo buffers, saves the target color to settings and clears the
    ''' global image index. The next opening must set that index again, because Load reads it.
    ''' </summary>
    Private Sub frmTranspCol_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        PicshowNew(picmemid).pb2(pb2id).Refresh()

        If (cbufpb2orgON) Then
            With cbufpb2org
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
            End With
            cbufpb2orgON = False
        End If

        With pb2NoTranspcbuf
            .r = Nothing
            .g = Nothing
            .b = Nothing
            .a = Nothing
        End With

        Dim I As Integer
        For I = 0 To cbuf2roiMAX
            With cbuf2roi(I)
                .buf.r = Nothing
                .buf.g = Nothing
                .buf.b = Nothing
                .buf.a = Nothing
            End With
        Next
        ' The ring is reset to empty so that a stale index is not used after its buffers were
        ' dropped.
        cbuf2roiLast = cbuf2roiMAX
        cbuf2roiCount = 0

        My.Settings.nudRtValue = TargetBGRA.r
        My.Settings.nudGtValue = TargetBGRA.g
        My.Settings.nudBtValue = TargetBGRA.b
        My.Settings.nudAtValue = TargetBGRA.a

        ' -1 marks that no image is assigned to this form any more.
        frmTranspCol_picmemid = -1

        ' Lines drawn through CreateGraphics are not kept by the controls. Repainting pb1 and each
        ' box in z-order removes leftover ROI outlines and lines.
        With PicshowNew(picmemid)
            .pb1.Refresh()
            Dim pb2zordernum As Integer = PicshowNew(picmemid).pb2Zordernum
            For I = 0 To pb2zordernum - 1
                Dim pb2id As Integer = .pb2Zorder2pb2id(I)
                .pb2(pb2id).Refresh()
            Next
        End With
    End Sub

    'ラジオボタンの相互のチェック処理中はTrueになる
    Private bd As Boolean

    ''' <summary>
    ''' Treats all eight mode buttons as one exclusive group. It unchecks and uncolors every button,
    ''' checks and highlights the sender, sets transpColCase and reloads the ROI fields for the new
    ''' mode.
    ''' </summary>
    Private Sub rbTranspCol_CheckedChanged(sender As Object, e As EventArgs) _
    Handles rbMovePicBox.CheckedChanged, _
            rbCol2col.CheckedChanged, _
            rbClickTwice.CheckedChanged, _
            rbResetPixel.CheckedChanged, _
            rbSetPixelwTargetCol.CheckedChanged, _
            rbFillatClick.CheckedChanged, _
            rbFillOriginalCol.CheckedChanged, _
            rbTargetCol.CheckedChanged

        ' Setting Checked below raises this handler again for the other buttons; bd makes those
        ' nested calls return at once.
        If (bd) Then Exit Sub
        Dim rb As RadioButton = CType(sender, RadioButton)
        If (rb Is Nothing) Then Exit Sub
        ' The handler also fires for the button being unchecked. Only the newly checked button is
        ' processed.
        If (rb.Checked = False) Then Exit Sub
        bd = True

        rbCol2col.Checked = False
        rbFillatClick.Checked = False
        rbFillOriginalCol.Checked = False
        rbTargetCol.Checked = False
        rbClickTwice.Checked = False
        rbMovePicBox.Checked = False
        rbResetPixel.Checked = False
        rbSetPixelwTargetCol.Checked = False


        rbCol2col.BackColor = Color.Transparent
        rbFillatClick.BackColor = Color.Transparent
        rbFillOriginalCol.BackColor = Color.Transparent
        rbTargetCol.BackColor = Color.Transparent
        rbClickTwice.BackColor = Color.Transparent
        rbResetPixel.BackColor = Color.Transparent
        rbSetPixelwTargetCol.BackColor = Color.Transparent
        rbMovePicBox.BackColor = Color.Transparent

        ' Saved so that Rect2LR can return to the previous fill mode after a plain rectangle is
        ' set.
        transpColCaseLast = transpColCase

        Select Case rb.Name
            Case rbCol2col.Name
                transpColCase = TRACOL.Col2col
                Me.rbCol2col.Checked = True
                rbCol2col.BackColor = Color.LightSalmon
            Case rbFillatClick.Name
                transpColCase = TRACOL.FillatClick
                Me.rbFillatClick.Checked = True
                rbFillatClick.BackColor = Color.LightSalmon
            Case rbFillOriginalCol.Name
                transpColCase = TRACOL.FillOriginalCol
                Me.rbFillOriginalCol.Checked = True
                rbFillOriginalCol.BackColor = Color.LightSalmon
            Case rbTargetCol.Name
                transpColCase = TRACOL.TargetCol
                Me.rbTargetCol.Checked = True
                rbTargetCol.BackColor = Color.LightSalmon
            Case rbClickTwice.Name
                ' Two-click input starts by waiting for the first corner.
                transpColCase = TRACOL.Rect2UL
                Me.rbClickTwice.Checked = True
                rbClickTwice.BackColor = Color.LightSalmon

                ' Restores the Rect/Fill/Line choice remembered in clicktwice. Setting those
                ' buttons runs rbRectOrLine_CheckedChanged.
                Select Case clicktwice
                    Case RECT2SET.Line
                        rbLine.Checked = True
                    Case RECT2SET.Fill
                        rbFill.Checked = True
                    Case Else
                        'RECT2SET.Rect
                        rbRect.Checked = True
                End Select
                ' Fill and Line change pixels, so the whole-image snapshot is taken now if none
                ' exists yet.
                If (rbFill.Checked Or rbLine.Checked) = False Then
                    rbRect.Checked = True
                Else
                    cbufpb2orgBackup()
                End If
            Case rbResetPixel.Name
                transpColCase = TRACOL.ResetPixel
                Me.rbResetPixel.Checked = True
                rbResetPixel.BackColor = Color.LightSalmon
            Case rbSetPixelwTargetCol.Name
                transpColCase = TRACOL.SetPixelwTargetCol
                Me.rbSetPixelwTargetCol.Checked = True
                rbSetPixelwTargetCol.BackColor = Color.LightSalmon
            Case rbMovePicBox.Name
                transpColCase = TRACOL.MovePicBox
                Me.rbMovePicBox.Checked = True
                rbMovePicBox.BackColor = Color.LightSalmon
        End Select

        tbxywhRect2_exit = True
        ' In Fill and Line modes the working ROI becomes the whole image (0,0,width,height), and
        ' the saved ROI is left as it was.
        If ((rbClickTwice.Checked) And (rbFill.Checked Or rbLine.Checked)) Then

            With PicshowNew(picmemid)
                wRect2 = .pb2(pb2id).Image.Width
                hRect2 = .pb2(pb2id).Image.Height
            End With
            xRect2 = 0
            yRect2 = 0
            tbxywhRect2_exit = True
            tbxRect2.Text = xRect2.ToString
            tbyRect2.Text = yRect2.ToString
            tbwRect2.Text = wRect2.ToString
            tbhRect2.Text = hRect2.ToString
            tbxywhRect2_exit = False

        ElseIf (((rbClickTwice.Checked) And (rbRect.Checked)) Or (rbFillatClick.Checked) Or (rbFillOriginalCol.Checked) Or (rbCol2col.Checked)) Then

            tbxywhRect2_exit = True
            tbxRect2.Text = xRect2SSI.ToString
            tbyRect2.Text = yRect2SSI.ToString
            tbwRect2.Text = wRect2SSI.ToString
            tbhRect2.Text = hRect2SSI.ToString
            xRect2 = xRect2SSI
            yRect2 = yRect2SSI
            wRect2 = wRect2SSI
            hRect2 = hRect2SSI
            tbxywhRect2_exit = False

        Else

            ' The remaining modes (move, pixel set or reset, target) also get the whole image as
            ' working ROI.
            With PicshowNew(picmemid)
                wRect2 = .pb2(pb2id).Image.Width
                hRect2 = .pb2(pb2id).Image.Height
            End With
            xRect2 = 0
            yRect2 = 0
            tbxywhRect2_exit = True
            tbxRect2.Text = xRect2.ToString
            tbyRect2.Text = yRect2.ToString
            tbwRect2.Text = wRect2.ToString
            tbhRect2.Text = hRect2.ToString
            tbxywhRect2_exit = False

        End If
        tbxywhRect2_exit = False

        ' Leaving two-click mode clears its sub-options. clicktwice still remembers the last
        ' choice.
        If (rbClickTwice.Checked = False) Then
            rbRect.Checked = False
            rbFill.Checked = False
            rbLine.Checked = False
        End If

        bd = False

    End Sub

    'transpColCase On
    Sub doTranspColFunc(xpb2im As Integer, ypb2im As Integer, _
                        a As Integer, r As Integer, g As Integer, b As Integer, _
                        PointWasInTranspColPb As Boolean)

        ' Handles one click given in pb2 image pixels, together with the clicked pixel's color and
        ' whether the point fell in the edited box. The cursors saved here are put back after the
        ' Select.
        Dim AMasterCursor As Cursor = frmImrMain.Cursor
        Dim APBCursor As Cursor = PicshowNew(picmemid).Cursor

        Select Case transpColCase

            Case TRACOL.MovePicBox

            ' The three color-replace modes share col2col, which tells them apart by the mode
            ' value it receives.
            Case TRACOL.Col2col, TRACOL.FillatClick, TRACOL.FillOriginalCol

                If (PointWasInTranspColPb) Then

                    ' The wait cursor stays until the restore after the Select.
                    frmImrMain.Cursor = Cursors.WaitCursor
                    PicshowNew(picmemid).Cursor = Cursors.WaitCursor

                    Call col2col(r, g, b, transpColCase, xpb2im, ypb2im)

                End If

            Case TRACOL.TargetCol

                If (PointWasInTranspColPb) Then
                End If

            Case TRACOL.Rect2UL

                ' First click: the corner is remembered and a 1x1 ROI is shown there, then the
                ' code waits for the opposite corner.
                xRect2first = xpb2im
                yRect2first = ypb2im
                Call setValuesofRect2Setting(xpb2im, ypb2im, 1, 1)
                transpColCase = TRACOL.Rect2LR
                ' For Fill and Line, the whole-image snapshot is taken before anything is drawn.
                If (rbFill.Checked Or rbLine.Checked) Then
                    cbufpb2orgBackup()
                End If

            Case TRACOL.Rect2LR

                Dim x1Rect2, y1Rect2, wRect2sel, hRect2sel As Integer

                With PicshowNew(picmemid)
                    ' Either corner order gives the same rectangle, with both ends inclusive.
                    ' First click (10,20) and second click (4,25) give x=4, width 10-4+1=7, y=20,
                    ' height 25-20+1=6.
                    If (xpb2im >= xRect2first) Then
                        x1Rect2 = xRect2first
                        wRect2sel = xpb2im - xRect2first + 1
                    Else
                        x1Rect2 = xpb2im
                        wRect2sel = xRect2first - xpb2im + 1
                    End If
                    If (ypb2im >= yRect2first) Then
                        y1Rect2 = yRect2first
                        hRect2sel = ypb2im - yRect2first + 1
                    Else
                        y1Rect2 = ypb2im
                        hRect2sel = yRect2first - ypb2im + 1
                    End If
                End With
                ' The ROI is clamped and shown before any drawing.
                Call setValuesofRect2Setting(x1Rect2, y1Rect2, wRect2sel, hRect2sel)

                ' The rectangle about to be filled or crossed is pushed onto the undo ring, so
                ' btnC2CBack can restore it.
                If (rbFill.Checked Or rbLine.Checked) Then
                    cbufpb2roiBackup()
                End If
                ' Fill paints the rectangle between the two clicked corners with TargetBGRA and
                ' then waits for a new first corner.
                If (rbFill.Checked) Then
                    transpColCase = TRACOL.Rect2UL
                    xRect2Second = xpb2im
                    yRect2Second = ypb2im
                    Dim MySetRectIm As Image = PicshowNew(picmemid).pb2(pb2id).Image
                    frmImrMain.Cursor = Cursors.WaitCursor
                    PicshowNew(picmemid).Cursor = Cursors.WaitCursor
                    imrSetRect(MySetRectIm, TargetBGRA, xRect2first, yRect2first, xpb2im, ypb2im, picmemid, pb2id)
                ElseIf (rbLine.Checked) Then
                    transpColCase = TRACOL.Rect2UL
                    xRect2Second = xpb2im
                    yRect2Second = ypb2im
                    Dim MySetRectIm As Image = PicshowNew(picmemid).pb2(pb2id).Image
                    imrSetLine(MySetRectIm, TargetBGRA, xRect2first, yRect2first, xpb2im, ypb2im, picmemid, pb2id)
                Else
                    ' For a plain rectangle, the new working ROI becomes the saved ROI. The
                    ' earlier fill mode is re-checked, and that handler sets transpColCase.
                    xRect2SSI = xRect2
                    yRect2SSI = yRect2
                    wRect2SSI = wRect2
                    hRect2SSI = hRect2

                    Select Case transpColCaseLast
                        Case TRACOL.Col2col
                            rbCol2col.Checked = True
                        Case TRACOL.FillatClick
                            rbFillatClick.Checked = True
                        Case TRACOL.FillOriginalCol
                            rbFillOriginalCol.Checked = True
                        Case Else
                            rbFillatClick.Checked = True
                    End Select
                End If

            Case TRACOL.ResetPixel

                If (PointWasInTranspColPb) Then

                    ' Reset needs the snapshot; without cbufpb2orgON the click does nothing.
                    If (cbufpb2orgON) Then

                        Dim pb2image As Bitmap 'バックグラウンド画像（座標(0,0)にある画像）
                        Dim imin1buf As Integer
                        Dim aOrg As Integer
                        Dim rOrg As Integer
                        Dim gOrg As Integer
                        Dim bOrg As Integer

                        pb2image = PicshowNew(picmemid).pb2(pb2id).Image
                        With PicshowNew(picmemid)
                            .setwithinIm(pb2image, xpb2im, ypb2im)
                        End With

                        ' Row-major index into the whole-image planes: pixel (3,2) in an image 100
                        ' wide is 2*100+3=203.
                        imin1buf = ypb2im * pb2image.Width + xpb2im
                        aOrg = cbufpb2org.a(imin1buf)
                        rOrg = cbufpb2org.r(imin1buf)
                        gOrg = cbufpb2org.g(imin1buf)
                        bOrg = cbufpb2org.b(imin1buf)
                        ' For the background box, cbuf(picmemid) gets the same snapshot color so
                        ' it matches the picture.
                        If (pb2id = 0) And (picmemid >= 0) Then
                            With cbuf(picmemid)
                                .a(imin1buf) = aOrg
                                .r(imin1buf) = rOrg
                                .g(imin1buf) = gOrg
                                .b(imin1buf) = bOrg
                            End With
                        End If
                        ' The snapshot color is written back including its alpha, so a pixel that
                        ' was made transparent regains its original opacity.
                        Dim Acol As Color = System.Drawing.Color.FromArgb(aOrg, rOrg, gOrg, bOrg)
                        imrSetPixel(pb2image, _
                                    xpb2im, ypb2im, _
                                    Acol)
                        PicshowNew(picmemid).pb1DispMemRefreshON = True
                        RefreshPBatTimer_picmemid = picmemid
                        PicshowNew(frmTranspCol_picmemid).pb1.Refresh()

                    End If

                End If

            Case TRACOL.SetPixelwTargetCol

                If (PointWasInTranspColPb) Then

                    ' The snapshot is taken at the first pixel edit, so ResetPixel and
                    ' btnInitImBack can later return to it.
                    cbufpb2orgBackup()

                    Dim rTar, gTar, bTar, aTar As Integer

                    rTar = TargetBGRA.r
                    gTar = TargetBGRA.g
                    bTar = TargetBGRA.b
                    ' Alpha is read from nudAt rather than from TargetBGRA.a; nudAt_ValueChanged_1
                    ' keeps the two equal.
                    aTar = nudAt.Value

                    Try
                        ' If the pixel already has the target color, the click is ignored and
                        ' nothing is recorded for undo.
                        If r = rTar And _
                        g = gTar And _
                        b = bTar And _
                        a = aTar Then
                            Exit Select
                        Else
                            Dim pb2image As Bitmap 'バックグラウンド画像（座標(0,0)にある画像）

                            pb2image = PicshowNew(picmemid).pb2(pb2id).Image
                            With PicshowNew(picmemid)
                                .setwithinIm(pb2image, xpb2im, ypb2im)
                            End With
                            Dim Acol As Color = System.Drawing.Color.FromArgb(aTar, rTar, gTar, bTar)
                            imrSetPixel(pb2image, _
                                        xpb2im, ypb2im, _
                                        Acol)
                            PicshowNew(picmemid).pb1DispMemRefreshON = True
                            RefreshPBatTimer_picmemid = picmemid
                            Call refreshPb(picmemid, pb2id)
                        End If
                    Catch ex As Exception
                        Dim MyStr As String = ex.Message
                        Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
                        myMsgBox(MyStr, MyStyle, APPNAME)
                        Exit Select
                    End Try

                    ' For the background box, the painted color is mirrored into cbuf(picmemid) at
                    ' the same row-major index.
                    If (pb2id = 0) And (picmemid >= 0) Then
                        Dim imin1buf As Integer
                        imin1buf = ypb2im * PicshowNew(picmemid).pb2(pb2id).Image.Width + xpb2im
                        With cbuf(picmemid)
                            .a(imin1buf) = CByte(aTar)
                            .r(imin1buf) = CByte(rTar)
                            .g(imin1buf) = CByte(gTar)
                            .b(imin1buf) = CByte(bTar)
                        End With
                    End If
                    ' The pixel's previous color (the a,r,g,b passed in) goes into the ring. The
                    ' index advances and wraps from 100 to 0, and the count stops growing at 101,
                    ' so once the ring is full the oldest entries are overwritten.
                    savepixcol_pb2_last = savepixcol_pb2_last + 1
                    If (savepixcol_pb2_last > SAVEPIXCOLMAX) Then savepixcol_pb2_last = 0
                    If (savepixcol_pb2_count <= SAVEPIXCOLMAX) Then savepixcol_pb2_count = savepixcol_pb2_count + 1
                    With savepixcol_pb2(savepixcol_pb2_last)
                        .x = xpb2im
                        .y = ypb2im
                        .a = a
                        .r = r
                        .g = g
                        .b = b
                    End With

                End If

            Case Else
                ' Any other mode falls back to moving the picture box.
                rbMovePicBox.Checked = True

        End Select

        frmImrMain.Cursor = AMasterCursor
        PicshowNew(picmemid).Cursor = APBCursor

    End Sub

    ''' <summary>
    ''' Sets the target color from any source. CByte raises an OverflowException for channel values
    ''' outside 0 to 255. Assigning nudAt.Value fires nudAt_ValueChanged_1 when the value changes,
    ''' and that handler writes the same alpha again.
    ''' </summary>
    Sub settargetcol(a As Integer, r As Integer, g As Integer, b As Integer)

        With TargetBGRA
            .r = CByte(r)
            .g = CByte(g)
            .b = CByte(b)
            .a = CByte(a)
        End With
        nudAt.Value = a
        Me.lblTargetColVal.Text = "rgb=(" & r & "," & g & "," & b & ")"
        Me.lblTargetColRect.BackColor = Color.FromArgb(255, r, g, b)

    End Sub

    ''' <summary>
    ''' An edit in any of the four ROI boxes re-reads all four and applies them through
    ''' setValuesofRect2Setting. That call clamps the values and writes the corrected ones back into
    ''' the boxes.
    ''' </summary>
    Private Sub tbxywhRect2_TextChanged(sender As Object, e As EventArgs) _
    Handles tbxRect2.TextChanged, _
            tbyRect2.TextChanged, _
            tbwRect2.TextChanged, _
            tbhRect2.TextChanged

        If (tbxywhRect2_exit) Then Exit Sub

        Dim x1Rect2, y1Rect2, wRect2, hRect2 As Integer

        ' Val stops at the first character that is not numeric and returns 0 for empty text, so a
        ' cleared box becomes 0. setValuesofRect2Setting then raises a zero width or height to 1.
        x1Rect2 = Val(Me.tbxRect2.Text)
        y1Rect2 = Val(Me.tbyRect2.Text)
        wRect2 = Val(Me.tbwRect2.Text)
        hRect2 = Val(Me.tbhRect2.Text)

        Call setValuesofRect2Setting(x1Rect2, y1Rect2, wRect2, hRect2)

    End Sub


    ''' <summary>
    ''' Sets both the working ROI and the saved ROI to the whole pb2 image.
    ''' </summary>
    Private Sub btnWholeImRegion_Click(sender As Object, e As EventArgs) Handles btnWholeImRegion.Click

        tbxywhRect2_exit = True
        tbxRect2.Text = "0"
        tbyRect2.Text = "0"
        Dim MyImage As Image = PicshowNew(picmemid).pb2(pb2id).Image
        ' Str puts a leading space before positive numbers; Val skips that space when the text is
        ' read back.
        tbwRect2.Text = Str(MyImage.Width)
        tbhRect2.Text = Str(MyImage.Height)
        MyImage = Nothing

        Call setValuesofRect2Setting(Val(Me.tbxRect2.Text), Val(Me.tbyRect2.Text), Val(Me.tbwRect2.Text), Val(Me.tbhRect2.Text))
        ' The clamped result, not the typed text, is copied into the saved SSI values.
        xRect2SSI = xRect2
        yRect2SSI = yRect2
        wRect2SSI = wRect2
        hRect2SSI = hRect2
        tbxywhRect2_exit = False
    End Sub

    Private Sub btnDispRegion_Click(sender As Object, e As EventArgs) Handles btnDispRegion.Click

        '現在の表示ウインドウをピクチャーボックスの全領域として、
        'tbxRect2, tbyRect2, tbwRect2, tbhRect2に値を設定するボタン

        'フォームのサイズ(Panel1.Widthなど）はClientサイズで、ピクチャーの座標はパネル座標、
        'つまりスクロールバーを除くクライアント座標領域の値として使う

        Dim cX1wFrm, cY1wFrm, ximStart, yimStart As Integer
        Dim pic1widthOrg, pic1heightOrg As Integer
        Dim cX1wPb2, cY1wPb2, pb2ltwhWidth, pb2ltwhHeight As Integer
        Dim ximEnd, yimEnd, cX2wPb2, cY2wPb2 As Integer
        Dim cX1imPb2, cY1imPb2 As Integer

        ' Works in panel client coordinates. The box's left and top (negative when scrolled off)
        ' and its right and bottom edges are compared with the panel size, then converted to image
        ' pixels through ximfromzoom and yimfromzoom.
        With PicshowNew(picmemid)

            cX1wFrm = .Panel1.Width 'Visual Studio 2012のPanel1.Clientはボトムスクロールバーの幅になるから
            cY1wFrm = .Panel1.Height
            pic1widthOrg = .pb1Width          '  .pb1.Image.Width
            pic1heightOrg = .pb1Height        '  .pb1.Image.Height
            ' Box 0 is placed by pb1's own position and size; other boxes are placed by their
            ' pb2ltwh rectangle.
            If (pb2id = 0) Then
                pb2ltwhWidth = .pb1Width
                pb2ltwhHeight = .pb1Height
                cX1wPb2 = .pb1Left
                cY1wPb2 = .pb1Top
            Else
                pb2ltwhWidth = .pb2ltwh(pb2id).Width
                pb2ltwhHeight = .pb2ltwh(pb2id).Height
                cX1wPb2 = .pb2ltwh(pb2id).Left
                cY1wPb2 = .pb2ltwh(pb2id).Top
            End If

            ' Right and bottom edges are inclusive: a box at left 10 that is 50 wide ends at 59.
            cX2wPb2 = cX1wPb2 + pb2ltwhWidth - 1
            cY2wPb2 = cY1wPb2 + pb2ltwhHeight - 1

            ' Position of the box relative to pb1's left and top.
            cX1imPb2 = cX1wPb2 - .pb1Left
            cY1imPb2 = cY1wPb2 - .pb1Top

            If (cX1wPb2 > cX1wFrm - 1) Then Exit Sub                '画像の左端がクライアント幅を超える場合には表示できない
            If (cX2wPb2 < 0) Then Exit Sub
            'もしピクチャーボックスのデータ上の右端がクライアントの
            'データ上の左端より前ならば、返る。

            If (cX1imPb2 > pic1widthOrg - 1) Then Exit Sub          '画像の左端が画像幅を超える場合には表示できない
            If (cY1wPb2 > cY1wFrm - 1) Then Exit Sub                '画像の上端がクライアント高さを超える場合には表示できない
            ' Each of these exits leaves the ROI unchanged when that part of the box lies outside
            ' the panel or the image.
            If (cY2wPb2 < 0) Then Exit Sub

            If (cY1imPb2 > pic1heightOrg - 1) Then Exit Sub

            ' A negative left means the box's first columns are scrolled off. That hidden width is
            ' converted into the first visible image column.
            If (cX1wPb2 < 0) Then
                ximStart = .ximfromzoom(-cX1wPb2)
            Else
                ximStart = 0
            End If
            If (cY1wPb2 < 0) Then
                yimStart = .yimfromzoom(-cY1wPb2)
            Else
                yimStart = 0
            End If
            ' The right and bottom edges are cut back to the panel's last visible pixel before
            ' conversion.
            If (cX2wPb2 > cX1wFrm - 1) Then cX2wPb2 = cX1wFrm - 1
            ximEnd = .ximfromzoom(cX2wPb2) - .ximfromzoom(cX1wPb2)
            If (cY2wPb2 > cY1wFrm - 1) Then cY2wPb2 = cY1wFrm - 1
            yimEnd = .yimfromzoom(cY2wPb2) - .yimfromzoom(cY1wPb2)

        End With

        ' The visible extent becomes both the working ROI and the saved ROI, after clamping.
        tbxywhRect2_exit = True
        tbxRect2.Text = ximStart.ToString
        tbyRect2.Text = yimStart.ToString
        tbwRect2.Text = Str(ximEnd - ximStart + 1)
        tbhRect2.Text = Str(yimEnd - yimStart + 1)
        Call setValuesofRect2Setting(Val(Me.tbxRect2.Text), Val(Me.tbyRect2.Text), Val(Me.tbwRect2.Text), Val(Me.tbhRect2.Text))
        xRect2SSI = xRect2
        yRect2SSI = yRect2
        wRect2SSI = wRect2
        hRect2SSI = hRect2
        tbxywhRect2_exit = False

    End Sub

    Private Sub btnSelColTable_Click(sender As Object, e As EventArgs) _
    Handles btnSelColTable.Click

        ' The chosen dialog color replaces only rgb; alpha keeps nudAt's value.
        If (ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Dim col As Color = ColorDialog1.Color
            Call settargetcol(nudAt.Value, col.R, col.G, col.B)
        End If

    End Sub

    ''' <summary>
    ''' Runs one color-replacement pass inside the working ROI for a click at (ximclick, yimclick).
    ''' It pushes the ROI onto the undo ring and cuts the same area from the whole-image snapshot.
    ''' Both buffers go to imrCol2Col with the tolerance settings, and the result is written into
    ''' the bitmap at the ROI position.
    ''' </summary>
    Private Sub col2col(r As Integer, g As Integer, b As Integer, alt As TRACOL, ximclick As Integer, yimclick As Integer)

        Dim c As Integer

        'xRect2, yRect2, wRect2, hRect2の範囲（ROI）についてcbufpb2orgからcbuf1roi2orgを作り、
        'ユーザーが指定するパラメータを入れて色の変換を行い、
        '結果のcbuf1roi2secをピクチャーボックスの画像に書き戻す。

        Dim col2col_par As C2CPAR
        Dim cbuf1roi2org, cbuf1roi2sec As ARGBBUF
        Dim bmpdata As BitmapData
        Dim bmpscan0 As IntPtr
        Dim bmp As Bitmap
        Dim x As Integer
        Dim y As Integer
        Dim imin1 As Integer
        Dim imgw, imgh As Integer
        Dim dxim, dyim, wdsp, hdsp As Integer
        Dim scanDataOffset As Integer

        Dim argbTranspROI As BGRACOL
        Dim argbTranspPb1Im As BGRACOL

        dxim = xRect2
        dyim = yRect2
        wdsp = wRect2
        hdsp = hRect2

        ' Clicks outside the ROI do nothing. With ROI x=50 and w=20, columns 50 to 69 are accepted
        ' and column 70 is not.
        If (ximclick < dxim) Or (ximclick >= dxim + wdsp) Then Exit Sub
        If (yimclick < dyim) Or (yimclick >= dyim + hdsp) Then Exit Sub

        ' The click is converted to ROI coordinates: image point (57,33) with ROI origin (50,30)
        ' gives (7,3).
        x = ximclick - dxim
        y = yimclick - dyim

        'xとyは透過させたい画像のクリック点座標からROI座標に変換した座標

        imin1 = wdsp * hdsp - 1

        ' Pushing the current ROI first makes cbuf2roi(cbuf2roiLast) the unaltered input for
        ' imrCol2Col and also the state that btnC2CBack restores.
        Call cbufpb2roiBackup()

        ' Allocating four byte planes of w*h can fail for large regions. On failure the message is
        ' shown and the method returns before the image is touched.
        Try
            With cbuf1roi2sec
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
                .r = New Byte(imin1) {}
                .g = New Byte(imin1) {}
                .b = New Byte(imin1) {}
                .a = New Byte(imin1) {}
            End With
        Catch ex As Exception
            With cbuf1roi2sec
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
            End With
            Dim MyStr As String = ex.Message
            Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
            myMsgBox(MyStr, MyStyle, APPNAME)
            Exit Sub
        End Try

        With PicshowNew(picmemid).pb2(pb2id).Image
            imgw = .Width
            imgh = .Height
        End With

        ' Only the first call in the form's life fills the snapshot, so cbuf1roi2org is cut from
        ' the image as it was when editing began.
        Call cbufpb2orgBackup()

        Try
            With cbuf1roi2org
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
                .r = New Byte(imin1) {}
                .g = New Byte(imin1) {}
                .b = New Byte(imin1) {}
                .a = New Byte(imin1) {}
            End With
        Catch ex As Exception
            With cbuf1roi2org
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
            End With
            Dim MyStr As String = ex.Message
            Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
            myMsgBox(MyStr, MyStyle, APPNAME)
            Exit Sub
        End Try
        c = cbuf_roi(cbufpb2org, cbuf1roi2org, imgw, imgh, dxim, dyim, wdsp, hdsp)

        With col2col_par
            .rav = r
            .gav = g
            .bav = b

            .rtar = TargetBGRA.r
            .gtar = TargetBGRA.g
            .btar = TargetBGRA.b
            .atar = nudAt.Value

            ' Tolerance window around the brightest channel of the clicked color. For (200,180,90)
            ' with nudV255tol 30, mav is 200 and the limits are 170 and 230. A mav of 240 with
            ' tolerance 30 gives 210 and 255 after clamping.
            Dim mav As Integer = Math.Max(Math.Max(r, g), b)

            Dim v255limit_down As Integer = CInt(mav - nudV255tol.Value)
            If (v255limit_down < 0) Then v255limit_down = 0
            Dim v255limit_up As Integer = CInt(mav + nudV255tol.Value)
            If (v255limit_up > 255) Then v255limit_up = 255
            .v1 = v255limit_down
            .v2 = v255limit_down
            .v3 = v255limit_up
            .v4 = v255limit_up
            ' Correlation threshold on a 1024 scale: nudC1024tol 24 gives 1000.
            .correl1 = CInt(1024 - nudC1024tol.Value)
            .correl2 = CInt(1024 - nudC1024tol.Value)

            .rgbp1m1 = c2crgbp1m1

            .delisopixs = nudDelIsoArea.Value

            ' c2cType encodes the mode for imrCol2Col: 2 for FillOriginalCol, 1 for FillatClick, 0
            ' for Col2col.
            If (alt = TRACOL.FillOriginalCol) Then
                .c2cType = 2
            ElseIf (alt = TRACOL.FillatClick) Then
                .c2cType = 1
            Else
                .c2cType = 0
            End If

            ' The click point is passed in ROI coordinates.
            .xclick = x
            .yclick = y
        End With

        ' The input is the ROI backup just pushed, the output goes to cbuf1roi2sec, and
        ' cbuf1roi2org supplies the snapshot region.
        c = imrCol2Col(cbuf2roi(cbuf2roiLast).buf, cbuf1roi2sec, cbuf1roi2org, wdsp, hdsp, col2col_par)

        ' When nudDelIsoArea is above 0, FillatClick runs a second pass on its own output. That
        ' pass is keyed to the target color with equal lower and upper limits, full correlation
        ' 1024, no channel selector and type 0; delisopixs carries over from the first pass.
        If (alt = TRACOL.FillatClick And nudDelIsoArea.Value > 0) Then
            Dim d As Integer
            With col2col_par
                .rav = .rtar
                .gav = .gtar
                .bav = .btar
                d = Math.Max(Math.Max(.rav, .gav), .bav)
                .v1 = d
                .v2 = d
                .v3 = d
                .v4 = d
                .correl1 = 1024
                .correl2 = 1024
                .rgbp1m1 = 0
                .c2cType = 0
            End With
            c = imrCol2Col(cbuf1roi2sec, cbuf1roi2sec, cbuf1roi2org, wdsp, hdsp, col2col_par)
        End If

        ' The snapshot region is freed before the bitmap is locked.
        With cbuf1roi2org
            .r = Nothing
            .g = Nothing
            .b = Nothing
            .a = Nothing
        End With
        With PicshowNew(picmemid).pb2(pb2id)
            bmp = .Image
        End With
        With bmp
            ' Locks the whole image as 32bpp ARGB. bmpdatafromcbuf gets the stride, the image
            ' width and the ROI position and size for writing cbuf1roi2sec back.
            bmpdata = bmp.LockBits( _
                    New Rectangle(0, 0, imgw, imgh), _
                    Imaging.ImageLockMode.ReadWrite, _
                    PixelFormat.Format32bppArgb)
            scanDataOffset = bmpdata.Stride
            bmpscan0 = bmpdata.Scan0
        End With
        Call bmpdatafromcbuf(bmpscan0, scanDataOffset, _
                             imgw, dxim, dyim, wdsp, hdsp, _
                             cbuf1roi2sec, argbTranspROI)
        ' The bitmap is unlocked before the box is refreshed and before pb2 index 0 is read back.
        bmp.UnlockBits(bmpdata)

        With cbuf1roi2sec
            .r = Nothing
            .g = Nothing
            .b = Nothing
            .a = Nothing
        End With

        With PicshowNew(picmemid)
            ' The box's transparency color is replaced only when the ROI reports a lower alpha.
            ' The previous value is kept in argbTranspC2CBackup.
            argbTranspC2CBackup = .argbTranspPb2(pb2id)
            If (argbTranspROI.a < .argbTranspPb2(pb2id).a) Then
                .argbTranspPb2(pb2id) = argbTranspROI
            End If
        End With

        PicshowNew(picmemid).pb2(pb2id).Refresh()

        ' For the background box, the whole bitmap is read back into cbuf(picmemid) and its
        ' transparency color is stored as argbTranspPb1.
        If (pb2id = 0) Then
            c = imrGraphicModule.im2argbbuf(bmp, _
                                             0, 0, _
                                             bmp.Width, bmp.Height, _
                                             cbuf(picmemid), _
                                             argbTranspPb1Im)
            PicshowNew(picmemid).argbTranspPb1 = argbTranspPb1Im

        End If

    End Sub

    ''' <summary>
    ''' Takes the whole-image snapshot at most once per session; nothing happens while cbufpb2orgON
    ''' is True. An allocation failure shows the message and drops the planes. A negative im2argbbuf
    ''' result also drops them and leaves the flag False, so the next call tries again.
    ''' </summary>
    Private Sub cbufpb2orgBackup()
        Dim x As Integer
        If (cbufpb2orgON = False) Then
            Dim pb2ImageBack As Image

            pb2ImageBack = PicshowNew(picmemid).pb2(pb2id).Image
            ' x holds the image width first and later im2argbbuf's result.
            x = pb2ImageBack.Width
            Dim h As Integer = pb2ImageBack.Height
            ' Index of the last pixel: a 100x80 image gives 7999, that is 8000 bytes per plane.
            Dim sizbuf As Integer = x * h - 1
            Try
                With cbufpb2org
                    .r = New Byte(sizbuf) {}
                    .g = New Byte(sizbuf) {}
                    .b = New Byte(sizbuf) {}
                    .a = New Byte(sizbuf) {}
                End With
            Catch ex As Exception
                Dim MyStr As String = ex.Message
                Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
                myMsgBox(MyStr, MyStyle, APPNAME)
                cbufpb2org.r = Nothing
                cbufpb2org.g = Nothing
                cbufpb2org.b = Nothing
                cbufpb2org.a = Nothing
                Exit Sub
            End Try
            x = im2argbbuf(pb2ImageBack, _
                           0, 0, x, h, _
                           cbufpb2org, _
                           argbTranspPb2org)
            If (x >= 0) Then
                cbufpb2orgON = True
            Else
                cbufpb2orgON = False
                cbufpb2org.r = Nothing
                cbufpb2org.g = Nothing
                cbufpb2org.b = Nothing
                cbufpb2org.a = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pushes the working ROI (xRect2..hRect2) into the next ring slot, overwriting the oldest slot
    ''' once all three are used, and makes that slot the newest. Callers that need a different
    ''' region set xRect2..hRect2 before calling.
    ''' </summary>
    Private Sub cbufpb2roiBackup()

        Dim x As Integer
        Dim _cbuf2roiLast As Integer
        ' The ring advances 0, 1, 2, then back to 0.
        _cbuf2roiLast = cbuf2roiLast + 1
        If (_cbuf2roiLast > cbuf2roiMAX) Then
            _cbuf2roiLast = 0
        End If

        Dim sizbuf As Integer

        With cbuf2roi(_cbuf2roiLast)
            .x = xRect2
            .y = yRect2
            .w = wRect2
            .h = hRect2
            sizbuf = .w * .h - 1
            Try
                With .buf
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                    .r = New Byte(sizbuf) {}
                    .g = New Byte(sizbuf) {}
                    .b = New Byte(sizbuf) {}
                    .a = New Byte(sizbuf) {}
                End With
            Catch ex As Exception
                ' If allocation fails, the method returns before cbuf2roiLast and the count move,
                ' so the previous backup stays the newest.
                With cbuf2roi(_cbuf2roiLast).buf
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                End With
                Dim MyStr As String = ex.Message
                Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
                myMsgBox(MyStr, MyStyle, APPNAME)
                Exit Sub
            End Try

            Dim bmp As Image
            bmp = PicshowNew(picmemid).pb2(pb2id).Image

            x = im2argbbuf(bmp, _
                           cbuf2roi(_cbuf2roiLast).x, cbuf2roi(_cbuf2roiLast).y, _
                           cbuf2roi(_cbuf2roiLast).w, cbuf2roi(_cbuf2roiLast).h, _
                           cbuf2roi(_cbuf2roiLast).buf, _
                           cbuf2roi(_cbuf2roiLast).argbTransp)
        End With
        cbuf2roiLast = _cbuf2roiLast
        ' The count stops at 3, which is one past cbuf2roiMAX, after which pushes reuse the oldest
        ' slot.
        If (cbuf2roiCount <= cbuf2roiMAX) Then
            cbuf2roiCount = cbuf2roiCount + 1
        End If

    End Sub

    ''' <summary>
    ''' Undo for region edits: the newest ring slot is written back into the bitmap at its saved
    ''' position, then freed, and the ring steps back one. Example: after pushes into slots 0, 1 and
    ''' 2 (newest 2, count 3), one click restores slot 2 and leaves newest 1 with count 2.
    ''' </summary>
    Private Sub btnC2CBack_Click(sender As Object, e As EventArgs) Handles btnC2CBack.Click
        If (cbuf2roiCount > 0) Then
            Dim MasterCursor As Cursor = frmImrMain.Cursor
            frmImrMain.Cursor = Cursors.WaitCursor
            Dim PBCursor As Cursor = PicshowNew(picmemid).Cursor
            PicshowNew(picmemid).Cursor = Cursors.WaitCursor

            Dim bmp As Bitmap
            Dim bmpdata As BitmapData
            Dim bmpscan0 As IntPtr
            Dim scanDataOffset As Integer
            Dim imgw, imgh As Integer
            Dim rectimg As Rectangle
            Dim argbTranspROI As BGRACOL

            bmp = PicshowNew(picmemid).pb2(pb2id).Image
            imgw = bmp.Width
            imgh = bmp.Height
            rectimg = New Rectangle(0, 0, imgw, imgh)

            With bmp
                bmpdata = bmp.LockBits( _
                        rectimg, _
                        Imaging.ImageLockMode.WriteOnly, _
                        PixelFormat.Format32bppArgb)
                scanDataOffset = bmpdata.Stride
                bmpscan0 = bmpdata.Scan0
            End With
            With cbuf2roi(cbuf2roiLast)
                Call bmpdatafromcbuf(bmpscan0, scanDataOffset, _
                                     imgw, .x, .y, _
                                     .w, .h, _
                                     .buf, _
                                     argbTranspROI)
            End With
            ' For the background box, the restored region is also copied into cbuf(picmemid) at
            ' the same position.
            If (pb2id = 0) Then
                With cbuf2roi(cbuf2roiLast)
                    Call imrCbuf2toCbuf1(.buf, .w, .h, cbuf(picmemid), imgw, imgh, .x, .y)
                End With
            End If
            ' The slot's planes are dropped after use, so the count and the index move back past
            ' it.
            With cbuf2roi(cbuf2roiLast)
                .buf.r = Nothing
                .buf.g = Nothing
                .buf.b = Nothing
                .buf.a = Nothing
            End With
            bmp.UnlockBits(bmpdata)

            '透過色nudAt.Valueは変化させてはならない
            If (PicshowNew(picmemid).argbTranspPb2(pb2id).a > argbTranspROI.a) Then
                ' Same rule as in col2col: the stored transparency color changes only when the
                ' restored region reports a lower alpha.
                PicshowNew(picmemid).argbTranspPb2(pb2id) = argbTranspROI
            End If

            cbuf2roiCount = cbuf2roiCount - 1
            cbuf2roiLast = cbuf2roiLast - 1
            If (cbuf2roiLast < 0) Then
                cbuf2roiLast = cbuf2roiMAX
            End If

            frmImrMain.Cursor = MasterCursor
            PicshowNew(picmemid).Cursor = PBCursor

        End If

        ' Repaints in every case, even when there was nothing to undo.
        With PicshowNew(picmemid)
            .pb1DrawLeftClickDownON = True
            .pb2(pb2id).Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Clamps a requested ROI to both the pb2 image and the part of pb1 that the box overlaps,
    ''' stores it as the working ROI, repaints and shows it. Example: a pb2 image 200 wide at left
    ''' 150 inside a pb1 image 300 wide, with a request of x=120, w=100. The width is cut to
    ''' 200-120=80, then to 300-120-150=30.
    ''' </summary>
    Private Sub setValuesofRect2Setting(x1 As Integer, y1 As Integer, w As Integer, h As Integer)

        Dim pb1w, pb1h, pb2pbw, pb2ph, cb21LeftFrmLeft, cb21TopFrmTop As Integer

        With PicshowNew(picmemid)
            pb1w = .pb1.Image.Width
            pb1h = .pb1.Image.Height
            pb2pbw = .pb2(pb2id).Image.Width
            pb2ph = .pb2(pb2id).Image.Height
            cb21LeftFrmLeft = .pb2iminpb1im(pb2id).Left
            cb21TopFrmTop = .pb2iminpb1im(pb2id).Top
        End With

        ' x is kept inside the pb2 image first, then inside pb1 given the box's left offset.
        If (x1 < 0) Then
            x1 = 0
        ElseIf (x1 > pb2pbw - 1) Then
            x1 = pb2pbw - 1
        End If
        If (x1 > pb1w - cb21LeftFrmLeft - 1) Then
            x1 = pb1w - cb21LeftFrmLeft - 1
        End If
        ' Width is at least 1, then limited by the right edges of the image and of pb1, measured
        ' from x.
        If (w < 1) Then
            w = 1
        ElseIf (w > pb2pbw - x1) Then
            w = pb2pbw - x1
        End If
        If (w > pb1w - x1 - cb21LeftFrmLeft) Then
            w = pb1w - x1 - cb21LeftFrmLeft
        End If

        ' Rows are clamped the same way against the height and the top offset.
        If (y1 < 0) Then
            y1 = 0
        ElseIf (y1 > pb2ph - 1) Then
            y1 = pb2ph - 1
        End If
        If (y1 > pb1h - cb21TopFrmTop - 1) Then
            y1 = pb1h - cb21TopFrmTop - 1
        End If
        If (h < 1) Then
            h = 1
        ElseIf (h > pb2ph - y1) Then
            h = pb2ph - y1
        End If
        If (h > pb1h - y1 - cb21TopFrmTop) Then
            h = pb1h - y1 - cb21TopFrmTop
        End If

        xRect2 = x1
        yRect2 = y1
        wRect2 = w
        hRect2 = h
        ' The box is repainted first. The text boxes are then updated with the guard on, so their
        ' TextChanged does not call back here.
        PicshowNew(picmemid).pb2(pb2id).Refresh()
        tbxywhRect2_exit = True
        tbxRect2.Text = x1.ToString
        tbyRect2.Text = y1.ToString
        tbwRect2.Text = w.ToString
        tbhRect2.Text = h.ToString
        tbxywhRect2_exit = False

    End Sub
    ''' <summary>
    ''' Draws the ROI outline, given in image pixels, scaled by pb1's zoom. It draws on the edited
    ''' box and on each box from that box's z-order position to the last, each in its own client
    ''' coordinates.
    ''' </summary>
    Sub imrDrawRect2Pb2(x1 As Integer, y1 As Integer, w As Integer, h As Integer)

        '画像座標（左上隅(0,0)）
        Dim zorderPb2 As Integer  'pb2がpb2zorderの中で持つZorder値
        Dim g As Graphics
        Dim z As Integer

        Dim p1 As Pen = New Pen(Color.LightSalmon, 1) '
        Dim p2 As Pen = New Pen(Color.DarkBlue, 1) '

        Dim pt1 As Integer
        Dim pt2 As Integer

        Dim aF() As Single = {3.0F, 3.0F}

        Dim pb1ZoomMin1 As Integer

        Dim pt1p2 As Integer
        Dim pt2p2 As Integer
        Dim x2, y2 As Integer
        Dim x1p2, x2p2, y1p2, y2p2 As Integer

        ' The 3-on, 3-off dashes let the solid LightSalmon line show in the gaps of the DarkBlue
        ' line drawn over it.
        p2.DashPattern = aF

        x2 = x1 + w - 1
        y2 = y1 + h - 1

        Dim pb1zoom As Integer = PicshowNew(picmemid).pb1disp_zoom
        ' A zoom above 1 magnifies: each image pixel spans pb1zoom screen pixels, and the far edge
        ' is moved to the last screen pixel of the last image pixel. Zoom 3 with x1=5 and w=4
        ' gives x2=8, left 15 and right 8*3+2=26.
        If (pb1zoom > 1) Then
            pb1ZoomMin1 = pb1zoom - 1
            pt1 = x1 * pb1zoom
            pt2 = y1 * pb1zoom
            pt1p2 = x2 * pb1zoom + pb1ZoomMin1
            pt2p2 = y2 * pb1zoom + pb1ZoomMin1
        ElseIf (pb1zoom < 0) Then
            pb1zoom = -pb1zoom
            pt1 = x1 \ pb1zoom
            pt2 = y1 \ pb1zoom
            pt1p2 = x2 \ pb1zoom
            pt2p2 = y2 \ pb1zoom
        Else
            pt1 = x1
            pt2 = y1
            pt1p2 = x2
            pt2p2 = y2
        End If
        Dim pb1Left As Integer
        Dim pb1Top As Integer

        With PicshowNew(picmemid)

            pb1Left = .pb1Left
            pb1Top = .pb1Top
            ' Box 0 is offset by pb1's left and top, other boxes by their pb2inpb1 offset, which
            ' gives one common coordinate space.
            If (pb2id = 0) Then
                pt1 += pb1Left
                pt2 += pb1Top
                pt1p2 += pb1Left
                pt2p2 += pb1Top
            Else
                With .pb2inpb1(pb2id)
                    pt1 = pt1 + .Left
                    pt2 = pt2 + .Top
                    pt1p2 = pt1p2 + .Left
                    pt2p2 = pt2p2 + .Top
                End With
            End If

            ' Walks up the z-order list from the edited box and skips entries below 0.
            zorderPb2 = .pb2ZorderfromPb2id(pb2id)
            For z = zorderPb2 To .pb2Zordernum - 1

                Dim pb2idz As Integer = .pb2Zorder2pb2id(z)
                If (pb2idz < 0) Then Continue For

                Dim pb2offx As Integer = .pb2ltwh(pb2idz).Left  '<0の時には頭が欠けている
                Dim pb2offy As Integer = .pb2ltwh(pb2idz).Top
                ' Only a negative offset, from a box cut off at its top or left, shifts the
                ' drawing; positive offsets are ignored.
                If (pb2offx > 0) Then pb2offx = 0
                If (pb2offy > 0) Then pb2offy = 0

                ' Each target box gets the common coordinates minus its own offset. For box 0
                ' drawing on itself, they are used as they are.
                With .pb2inpb1(pb2idz)
                    If (pb2id = 0) Then
                        If (pb2id = pb2idz) Then
                            x1p2 = pt1
                            y1p2 = pt2
                            x2p2 = pt1p2
                            y2p2 = pt2p2
                        Else
                            x1p2 = pt1 - pb1Left - .Left + pb2offx
                            y1p2 = pt2 - pb1Top - .Top + pb2offy
                            x2p2 = pt1p2 - pb1Left - .Left + pb2offx
                            y2p2 = pt2p2 - pb1Top - .Top + pb2offy
                        End If
                    Else
                        x1p2 = pt1 - .Left + pb2offx
                        y1p2 = pt2 - .Top + pb2offy
                        x2p2 = pt1p2 - .Left + pb2offx
                        y2p2 = pt2p2 - .Top + pb2offy
                    End If
                End With

                With .pb2(pb2idz)
                    ' The outline is drawn on the control surface, not into the bitmap, and
                    ' disappears on the next repaint.
                    g = .CreateGraphics()
                    g.DrawLine(p1, x1p2, y1p2, x2p2, y1p2)
                    g.DrawLine(p1, x2p2, y1p2, x2p2, y2p2)
                    g.DrawLine(p1, x2p2, y2p2, x1p2, y2p2)
                    g.DrawLine(p1, x1p2, y2p2, x1p2, y1p2)
                    g.DrawLine(p2, x1p2, y1p2, x2p2, y1p2)
                    g.DrawLine(p2, x2p2, y1p2, x2p2, y2p2)
                    g.DrawLine(p2, x2p2, y2p2, x1p2, y2p2)
                    g.DrawLine(p2, x1p2, y2p2, x1p2, y1p2)
                    g.Dispose()
                End With

            Next

        End With
        p1.Dispose()
        p2.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a line between two image points, using the same two-pen style and the same per-box
    ''' translation as imrDrawRect2Pb2.
    ''' </summary>
    Sub imrDrawLineinPb2(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)

        '画像座標（左上隅(0,0)）
        Dim zorderPb2 As Integer  'pb2がpb2zorderの中で持つZ-order値
        Dim g As Graphics
        Dim z As Integer

        Dim p1 As Pen = New Pen(Color.LightSalmon, 1) '
        Dim p2 As Pen = New Pen(Color.DarkBlue, 1) '

        Dim aF() As Single = {3.0F, 3.0F}

        Dim x1p2, x2p2, y1p2, y2p2 As Integer

        p2.DashPattern = aF
        Dim pb1zoom As Integer
        Dim pb1ZoomDiv2 As Integer
        Dim xt1p2, xt2p2, yt1p2, yt2p2 As Integer

        pb1zoom = PicshowNew(picmemid).pb1disp_zoom
        ' Under magnification each end sits in the middle of its screen-pixel block: zoom 4 maps
        ' x=5 to 5*4+2=22, within 20 to 23.
        pb1ZoomDiv2 = pb1zoom \ 2
        If (pb1zoom > 1) Then
            If (x1 <= x2) Then
                xt1p2 = x1 * pb1zoom + pb1ZoomDiv2
                xt2p2 = x2 * pb1zoom + pb1ZoomDiv2
            Else
                xt2p2 = x2 * pb1zoom + pb1ZoomDiv2
                xt1p2 = x1 * pb1zoom + pb1ZoomDiv2
            End If
            If (y1 <= y2) Then
                yt1p2 = y1 * pb1zoom + pb1ZoomDiv2
                yt2p2 = y2 * pb1zoom + pb1ZoomDiv2
            Else
                yt2p2 = y2 * pb1zoom + pb1ZoomDiv2
                yt1p2 = y1 * pb1zoom + pb1ZoomDiv2
            End If
        ElseIf (pb1zoom < 0) Then
            ' A negative zoom divides as in imrDrawRect2Pb2, and zoom 0 or 1 uses image
            ' coordinates.
            pb1zoom = -pb1zoom
            xt1p2 = x1 \ pb1zoom
            yt1p2 = y1 \ pb1zoom
            xt2p2 = x2 \ pb1zoom
            yt2p2 = y2 \ pb1zoom
        Else
            xt1p2 = x1
            yt1p2 = y1
            xt2p2 = x2
            yt2p2 = y2
        End If
        Dim pb1Left As Integer
        Dim pb1Top As Integer

        With PicshowNew(picmemid)
            pb1Left = .pb1Left
            pb1Top = .pb1Top
            If (pb2id = 0) Then
                xt1p2 += pb1Left
                yt1p2 += pb1Top
                xt2p2 += pb1Left
                yt2p2 += pb1Top
            Else
                With .pb2inpb1(pb2id)
                    xt1p2 = xt1p2 + .Left
                    yt1p2 = yt1p2 + .Top
                    xt2p2 = xt2p2 + .Left
                    yt2p2 = yt2p2 + .Top
                End With
            End If

            zorderPb2 = .pb2ZorderfromPb2id(pb2id)
            For z = zorderPb2 To .pb2Zordernum - 1
                Dim pb2idz As Integer = .pb2Zorder2pb2id(z)
                If (pb2idz < 0) Then Continue For
                Dim pb2offx As Integer = .pb2ltwh(pb2idz).Left  '<0の時には頭が欠けている
                Dim pb2offy As Integer = .pb2ltwh(pb2idz).Top
                If (pb2offx > 0) Then pb2offx = 0
                If (pb2offy > 0) Then pb2offy = 0
                With .pb2inpb1(pb2idz)
                    If (pb2id = 0) Then
                        If (pb2id = pb2idz) Then
                            x1p2 = xt1p2
                            y1p2 = yt1p2
                            x2p2 = xt2p2
                            y2p2 = yt2p2
                        Else
                            x1p2 = xt1p2 - pb1Left - .Left + pb2offx
                            y1p2 = yt1p2 - pb1Top - .Top + pb2offy
                            x2p2 = xt2p2 - pb1Left - .Left + pb2offx
                            y2p2 = yt2p2 - pb1Top - .Top + pb2offy
                        End If
                    Else
                        x1p2 = xt1p2 - .Left + pb2offx
                        y1p2 = yt1p2 - .Top + pb2offy
                        x2p2 = xt2p2 - .Left + pb2offx
                        y2p2 = yt2p2 - .Top + pb2offy
                    End If
                End With

                With .pb2(pb2idz)
                    ' As with the rectangle, the line lives only on the control surface until the
                    ' next repaint.
                    g = .CreateGraphics()
                    g.DrawLine(p1, x1p2, y1p2, x2p2, y2p2)
                    g.DrawLine(p2, x1p2, y1p2, x2p2, y2p2)
                    g.Dispose()
                End With
            Next
        End With
        p1.Dispose()
        p2.Dispose()

    End Sub


    ''' <summary>
    ''' Only the button that becomes checked writes, so c2crgbp1m1 follows the last checked of the
    ''' four.
    ''' </summary>
    Private Sub rbRp1_CheckedChanged(sender As Object, e As EventArgs) Handles rbRp1.CheckedChanged
        If (rbRp1.Checked) Then
            c2crgbp1m1 = 1
        End If
    End Sub

    Private Sub rbGp1_CheckedChanged(sender As Object, e As EventArgs) Handles rbGp1.CheckedChanged
        If (rbGp1.Checked) Then
            c2crgbp1m1 = 2
        End If
    End Sub

    Private Sub rbBp1_CheckedChanged(sender As Object, e As EventArgs) Handles rbBp1.CheckedChanged
        If (rbBp1.Checked) Then
            c2crgbp1m1 = 3
        End If
    End Sub

    Private Sub rbNop1_CheckedChanged(sender As Object, e As EventArgs) Handles rbNop1.CheckedChanged
        If (rbNop1.Checked) Then
            c2crgbp1m1 = 0
        End If
    End Sub

    Private Sub btnBack2OrgCol_Click(sender As Object, e As EventArgs) Handles btnBack2OrgCol.Click
        Call pixelColBack_pb2()
    End Sub
    ''' <summary>
    ''' Undo for single pixels: the newest record is taken from the pixel ring, its color is painted
    ''' back at its point, and the index steps back, wrapping from 0 to 100. When the count is 0,
    ''' only the repaint at the end happens.
    ''' </summary>
    Sub pixelColBack_pb2()

        If (savepixcol_pb2_count > 0) Then
            savepixcol_pb2_count = savepixcol_pb2_count - 1

            Dim i, j As Integer
            Dim r, g, b, a As Integer
            Dim pb2 As PictureBox

            ' The slot is read before the index moves back, so the next call reads the record
            ' before this one.
            i = savepixcol_pb2_last
            j = savepixcol_pb2(i).x
            Dim k As Integer = savepixcol_pb2(i).y
            r = savepixcol_pb2(i).r
            g = savepixcol_pb2(i).g
            b = savepixcol_pb2(i).b
            a = savepixcol_pb2(i).a
            savepixcol_pb2_last = savepixcol_pb2_last - 1
            If (savepixcol_pb2_last < 0) Then
                savepixcol_pb2_last = SAVEPIXCOLMAX
            End If
            Dim imin1buf As Integer

            pb2 = PicshowNew(picmemid).pb2(pb2id)
            Try
                Dim bmp As Bitmap

                bmp = pb2.Image
                With PicshowNew(picmemid)
                    .setwithinIm(bmp, j, k)
                End With

                Dim acol As Color = System.Drawing.Color.FromArgb(a, r, g, b)
                imrSetPixel(bmp, _
                            j, k, _
                            acol)
                ' Row-major index into cbuf(picmemid), needed only for the background box.
                If (pb2id = 0) Then
                    imin1buf = k * bmp.Width + j
                End If

            Catch ex As Exception
                Dim MyStr As String = ex.Message
                Dim MyStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
                myMsgBox(MyStr, MyStyle, APPNAME)
            End Try
            pb2 = Nothing

            If (pb2id = 0) Then
                With cbuf(picmemid)
                    .a(imin1buf) = a
                    .r(imin1buf) = r
                    .g(imin1buf) = g
                    .b(imin1buf) = b
                End With
            End If
        End If

        ' Repaints even when the ring is empty.
        With PicshowNew(picmemid)
            .pb1DrawLeftClickDownON = True
            .pb2(pb2id).Refresh()
        End With

    End Sub

    Private Sub btnInitImBack_Click(sender As Object, e As EventArgs) Handles btnInitImBack.Click
        '画像が初期（具体的にはコールされた時）に設定されていた色に戻す

        Dim pb2BackImage_Now As Image
        pb2BackImage_Now = PicshowNew(picmemid).pb2(pb2id).Image

        Dim pb2BackImageARGB_Now As BGRACOL
        ' Needs the snapshot. Before any backup exists, the button only repaints.
        If (cbufpb2orgON) Then
            Dim MasterCursor As Cursor = frmImrMain.Cursor
            frmImrMain.Cursor = Cursors.WaitCursor
            Dim PBCursor As Cursor = PicshowNew(picmemid).Cursor
            PicshowNew(picmemid).Cursor = Cursors.WaitCursor

            Dim i As Integer
            Dim bmp As Image
            bmp = PicshowNew(picmemid).pb2(pb2id).Image

            Dim x, y, w, h As Integer
            '元に戻す前の画像全体をROIとして退避しておく
            x = xRect2
            y = yRect2
            w = wRect2
            h = hRect2
            ' cbufpb2roiBackup reads the working ROI, so that ROI is swapped for the whole image
            ' while the current image is pushed onto the undo ring, then restored. btnC2CBack can
            ' then undo this reset.
            xRect2 = 0
            yRect2 = 0
            wRect2 = bmp.Width
            hRect2 = bmp.Height
            Call cbufpb2roiBackup()
            xRect2 = x
            yRect2 = y
            wRect2 = w
            hRect2 = h
            bmp = Nothing

            ' The snapshot is written into the live image, and the transparency color it reports
            ' becomes the box's.
            i = imfromargbbuf(pb2BackImage_Now, _
                              0, 0, pb2BackImage_Now.Width, pb2BackImage_Now.Height, _
                              cbufpb2org, _
                              pb2BackImageARGB_Now)
            PicshowNew(picmemid).argbTranspPb2(pb2id) = pb2BackImageARGB_Now

            ' For the background box, the restored image is read back into cbuf(picmemid).
            If (pb2id = 0) Then
                i = im2argbbuf(pb2BackImage_Now, _
                               0, 0, pb2BackImage_Now.Width, pb2BackImage_Now.Height, _
                               cbuf(picmemid), _
                               pb2BackImageARGB_Now)
            End If
            frmImrMain.Cursor = MasterCursor
            PicshowNew(picmemid).Cursor = PBCursor

        End If

        With PicshowNew(picmemid)
            .pb1DrawLeftClickDownON = True
            .pb2(pb2id).Refresh()
        End With

    End Sub
    ''' <summary>
    ''' Keeps Rect, Fill and Line exclusive, records the choice in clicktwice and checks
    ''' rbClickTwice, which runs the mode handler if it was not already checked. Choosing Rect also
    ''' loads the saved ROI into the text boxes and the working ROI.
    ''' </summary>
    Private Sub rbRectOrLine_CheckedChanged(sender As Object, e As EventArgs) _
    Handles rbRect.CheckedChanged, rbFill.CheckedChanged, rbLine.CheckedChanged

        If (rbRect.Checked) Then
            clicktwice = RECT2SET.Rect
            rbFill.Checked = False
            rbLine.Checked = False
            rbClickTwice.Checked = True
            tbxywhRect2_exit = True
            tbxRect2.Text = xRect2SSI.ToString
            tbyRect2.Text = yRect2SSI.ToString
            tbwRect2.Text = wRect2SSI.ToString
            tbhRect2.Text = hRect2SSI.ToString
            tbxywhRect2_exit = False
            xRect2 = xRect2SSI
            yRect2 = yRect2SSI
            wRect2 = wRect2SSI
            hRect2 = hRect2SSI
        ElseIf (rbFill.Checked) Then
            clicktwice = RECT2SET.Fill
            rbLine.Checked = False
            rbRect.Checked = False
            rbClickTwice.Checked = True
        ElseIf (rbLine.Checked) Then
            clicktwice = RECT2SET.Line
            rbRect.Checked = False
            rbFill.Checked = False
            rbClickTwice.Checked = True
        End If

    End Sub

    Private Sub nudAt_ValueChanged(sender As Object, e As EventArgs)
        TargetBGRA.a = CByte(nudAt.Value)
    End Sub

    ''' <summary>
    ''' The three buttons pass 2, 1 and -1 to targetcol_SwellShrinkInverse.
    ''' </summary>
    Private Sub btnSwell_Click(sender As Object, e As EventArgs) Handles btnSwell.Click
        Call targetcol_SwellShrinkInverse(2)
    End Sub

    Private Sub btnShrink_Click(sender As Object, e As EventArgs) Handles btnShrink.Click
        Call targetcol_SwellShrinkInverse(1)
    End Sub

    Private Sub btnInverse_Click(sender As Object, e As EventArgs) Handles btnInverse.Click
        Call targetcol_SwellShrinkInverse(-1)
    End Sub

    ''' <summary>
    ''' Applies one of three region operations with the target color to the saved ROI. The ROI is
    ''' pushed onto the undo ring, and the operation reads that backup (for 1 and -1 also the
    ''' snapshot region) and writes cbuf1roi2sec. That buffer is copied back at the ROI position.
    ''' </summary>
    Private Sub targetcol_SwellShrinkInverse(swellshrinkinv_par As Integer)
        Dim MasterCursor As Cursor = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor
        Dim PBCursor As Cursor = PicshowNew(picmemid).Cursor
        PicshowNew(picmemid).Cursor = Cursors.WaitCursor
        Dim ret, imgh, imgw, cbufsize As Integer

        ' The saved ROI is used, not the working one. The working ROI is set to it so that
        ' cbufpb2roiBackup pushes the same region.
        Dim xofROI As Integer = xRect2SSI
        Dim yofROI As Integer = yRect2SSI
        imgw = wRect2SSI
        imgh = hRect2SSI
        ' cbufsize is based on the ROI size. imgw and imgh are later reused for the full image
        ' size before locking.
        cbufsize = imgw * imgh - 1

        xRect2 = xofROI
        yRect2 = yofROI
        wRect2 = imgw
        hRect2 = imgh

        Call cbufpb2roiBackup()

        Dim cbuf1roi2org As ARGBBUF
        Dim cbuf1roi2sec As ARGBBUF
        Dim cbuf2swell2shrink As COLSEA
        Dim argbTranspROI As BGRACOL
        Dim argbTranspPb1 As BGRACOL
        Try
            With cbuf1roi2sec
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
                .r = New Byte(cbufsize) {}
                .g = New Byte(cbufsize) {}
                .b = New Byte(cbufsize) {}
                .a = New Byte(cbufsize) {}
            End With
        Catch ex As Exception
            With cbuf1roi2sec
                .r = Nothing
                .g = Nothing
                .b = Nothing
                .a = Nothing
            End With
            Dim MyStr As String = ex.Message
            Dim MyStyles As MsgBoxStyle = MsgBoxStyle.OkOnly
            myMsgBox(MyStr, MyStyles, APPNAME)
            frmImrMain.Cursor = MasterCursor
            PicshowNew(picmemid).Cursor = PBCursor
            ' Allocation failure restores both cursors before returning.
            Exit Sub
        End Try

        With PicshowNew(picmemid).pb2(pb2id).Image
            imgw = .Width
            imgh = .Height
        End With
        ' The snapshot is filled only on first use, so the region cut from it below comes from the
        ' image as it was when editing began.
        Call cbufpb2orgBackup()

        With cbuf2swell2shrink
            .a = nudAt.Value
            .r = TargetBGRA.r
            .g = TargetBGRA.g
            .b = TargetBGRA.b
        End With

        ' Case 2 passes only the backup and the output. Cases 1 and -1 also cut the same region
        ' from the snapshot first and free it afterwards.
        Select Case swellshrinkinv_par

            Case 2

                ret = imrC2CShrink(cbuf2roi(cbuf2roiLast).buf, cbuf1roi2sec, _
                                         wRect2SSI, hRect2SSI, cbuf2swell2shrink)

            Case 1

                With cbuf1roi2org
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                    Try

                        .r = New Byte(cbufsize) {}
                        .g = New Byte(cbufsize) {}
                        .b = New Byte(cbufsize) {}
                        .a = New Byte(cbufsize) {}
                    Catch ex As Exception
                        .r = Nothing
                        .g = Nothing
                        .b = Nothing
                        .a = Nothing
                        Dim MyStr As String = ex.Message
                        Dim MyStyles As MsgBoxStyle = MsgBoxStyle.OkOnly
                        myMsgBox(MyStr, MyStyles, APPNAME)
                        frmImrMain.Cursor = MasterCursor
                        PicshowNew(picmemid).Cursor = PBCursor
                        Exit Sub
                    End Try
                    ret = cbuf_roi(cbufpb2org, cbuf1roi2org, _
                                                 imgw, imgh, xofROI, yofROI, _
                                                 wRect2SSI, hRect2SSI)
                    ret = imrC2CSwell(cbuf2roi(cbuf2roiLast).buf, cbuf1roi2sec, cbuf1roi2org, _
                                                 wRect2SSI, hRect2SSI, cbuf2swell2shrink)
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                End With

            Case -1

                With cbuf1roi2org
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                    Try

                        .r = New Byte(cbufsize) {}
                        .g = New Byte(cbufsize) {}
                        .b = New Byte(cbufsize) {}
                        .a = New Byte(cbufsize) {}
                    Catch ex As Exception
                        .r = Nothing
                        .g = Nothing
                        .b = Nothing
                        .a = Nothing
                        Dim MyStr As String = ex.Message
                        Dim MyStyles As MsgBoxStyle = MsgBoxStyle.OkOnly
                        myMsgBox(MyStr, MyStyles, APPNAME)
                        frmImrMain.Cursor = MasterCursor
                        PicshowNew(picmemid).Cursor = PBCursor
                        Exit Sub
                    End Try
                    ret = cbuf_roi(cbufpb2org, cbuf1roi2org, _
                                             imgw, imgh, xofROI, yofROI, _
                                             wRect2SSI, hRect2SSI)
                    ret = imrC2CInverse(cbuf2roi(cbuf2roiLast).buf, cbuf1roi2sec, cbuf1roi2org, _
                                             wRect2SSI, hRect2SSI, cbuf2swell2shrink)
                    .r = Nothing
                    .g = Nothing
                    .b = Nothing
                    .a = Nothing
                End With

        End Select

        Dim bmp As Bitmap
        Dim bmpdata As BitmapData
        Dim bmpscan0 As IntPtr
        Dim scanDataOffset As Integer


        bmp = PicshowNew(picmemid).pb2(pb2id).Image
        With bmp
            bmpdata = bmp.LockBits( _
                    New Rectangle(0, 0, imgw, imgh), _
                    Imaging.ImageLockMode.ReadWrite, _
                    PixelFormat.Format32bppArgb)
            scanDataOffset = bmpdata.Stride
            bmpscan0 = bmpdata.Scan0
        End With

        'ROIの位置(xofROI, yofROI)にcbuf1roi2secをコピーする。
        Call bmpdatafromcbuf(bmpscan0, scanDataOffset, _
                        imgw, xofROI, yofROI, _
                        wRect2SSI, hRect2SSI, _
                             cbuf1roi2sec, _
                             argbTranspROI)


        bmp.UnlockBits(bmpdata)

        With cbuf1roi2sec
            .r = Nothing
            .g = Nothing
            .b = Nothing
            .a = Nothing
        End With
        PicshowNew(picmemid).pb2(pb2id).Refresh()

        ' For the background box, the whole bitmap is read back into cbuf(picmemid) and its
        ' transparency color is stored as argbTranspPb1.
        If (pb2id = 0) Then
            ret = imrGraphicModule.im2argbbuf(bmp, _
                                             0, 0, bmp.Width, bmp.Height, _
                                             cbuf(picmemid), _
                                             argbTranspPb1)
            PicshowNew(picmemid).argbTranspPb1 = argbTranspPb1
        End If

        With PicshowNew(picmemid)
            .pb1DrawLeftClickDownON = True
            .pb2(pb2id).Refresh()
        End With
        frmImrMain.Cursor = MasterCursor
        PicshowNew(picmemid).Cursor = PBCursor

    End Sub

    ''' <summary>
    ''' Keeps TargetBGRA's alpha equal to nudAt. CByte raises OverflowException for values outside 0
    ''' to 255.
    ''' </summary>
    Private Sub nudAt_ValueChanged_1(sender As Object, e As EventArgs) Handles nudAt.ValueChanged
        TargetBGRA.a = CByte(nudAt.Value)
    End Sub
End Class
