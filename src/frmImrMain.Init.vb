' Runs the main form's startup. imrinit checks for required files beside the program, hands the
' license file to imrdllinit, fills the processing, GUI and gain parameters, and requires the
' license-agreement setting; it returns False when startup must stop. The parameter routines must
' run in order: defaults go into ipDef, are assigned to ipCur, and ipCur.cg is then overwritten
' from the controls. curImdisp.lastOKpath_in and tbImInFN are shared by startup, the closing
' handler (which writes the loaded input path back into the text box) and the file dialog routines
' (which fill the text box and the file info display).
Option Explicit On

Imports System.IO
Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    Private Function imrinit() As Boolean
        Dim pgdir As String
        Dim faultcode As Integer
        Dim filename As String
        Dim imr As Integer
        Dim rstr As String
        Dim rmsgstyle As Microsoft.VisualBasic.MsgBoxStyle
        Dim licstartdate As System.DateTime

        ' App.Path gives the folder of the executable, while CurDir gives the process's current
        ' directory; the two can differ when the program is started from a shortcut or another
        ' folder.
        DirProgram = App.Path()
        DirExecuted = CurDir()
        Try
            ' Any exception from the desktop DC lookup is swallowed, so startup goes on and
            ' hDCdesktop keeps whatever value it had.
            hDCdesktop = getDestTopHDC()
        Catch ex As Exception

        End Try

        ' imrfilecheck returns -1 to abort and otherwise the bit sum of missing optional files (0,
        ' 1, 4 or 5), because a missing bit 8 file always forces -1.
        faultcode = imrfilecheck(DirExecuted)
        imrinit = True
        ' Defaults to success; each later failure point resets it to False and leaves at once.
        If (faultcode < 0) Then
            imrinit = False
            Exit Function
        ElseIf (faultcode < 1000 / 125) Then '1000=8*125; 8=2^3
            filename = "imagingrium.lic"
            pgdir = DirProgram & "\" & filename
            ' The license file is looked up in the program folder, not the current directory; the
            ' returned term date is an OLE Automation date, a day count held as a Double.
            lic_term_date = imrdllinit(pgdir, cultureCur)

            If (DebugImagingriumExe > 0) Then
                myMsgBox("lic_term_date=" & System.DateTime.FromOADate(lic_term_date).ToString, MsgBoxStyle.OkOnly, APPNAME)
            End If

            ' Today is midnight of the current day, so cur_date is a whole day number in the same
            ' units as lic_term_date.
            cur_date = Today.ToOADate

            If (DebugImagingriumExe > 0) Then
                myMsgBox("cur_date=" & System.DateTime.FromOADate(cur_date).ToString, MsgBoxStyle.OkOnly, APPNAME)
            End If

        End If

        ' The difference is in days; the limit is 365 * 2 + 32 = 762. A term date 800 days ahead
        ' gives 800 > 762 and shows the warning, but startup continues and imrinit stays True.
        If ((lic_term_date - cur_date) > (365 * 2 + 32)) Then
            If (cultureCur = "ja-JP") Then
                myMsgBox("License file error: ライセンス期間が長過ぎます。", MsgBoxStyle.OkOnly, APPNAME)
            Else
                myMsgBox("License file error: The license period is too long.", MsgBoxStyle.OkOnly, APPNAME)
            End If
        End If

        ' This title is replaced again inside imrInitGuiPar, which sets a culture-specific suffix
        ' instead of PROCNAME.
        Me.Text = APPNAME & "  Ver." & APPVER & ":  " & PROCNAME
        btnExe.BackColor = System.Drawing.Color.Pink

        ' A False from firstDispRes stops startup before any parameter or GUI setup is done.
        If firstDispRes() = False Then
            imrinit = False
            Exit Function
        End If

        ' -1 marks "no picture slot"; ImInSel_sub and the closing handler test picmemid_in >= 0
        ' before using it as an index.
        curImdisp.picmemid_in = -1
        curImdisp.picnum_in = -1

        curImdisp.lastOKpath_in = ""
        curImdisp.picmemid_act = -1

        ' Clears 21 slots (0 through 20) of the slot-to-picture map to -1.
        For imr = 0 To 20
            Picmemid2Picnum(imr) = -1
        Next

        gbCorrectionOrEffect.Visible = False
        gbWhiteBalance.Visible = False
        ' The ranges must be set before imrInitGuiPar reads nudProcLevel and nudEdgeLevel into
        ' ipCur.cg, so the read values lie in 0..3 and 0..4.
        nudProcLevel.Minimum = 0
        nudProcLevel.Maximum = 3
        nudEdgeLevel.Minimum() = 0
        nudEdgeLevel.Maximum() = 4

        ' Order matters: defaults first, then ipCur from ipDef, then the controls overwrite
        ' ipCur.cg.
        imrInitProcParDefult()
        imrInitProcParCur()
        imrInitGuiPar()
        If DebugImagingriumExe > 0 Then myMsgBox("inrInitGuiPar() done", MsgBoxStyle.OkOnly, APPNAME)

        imrInitGainPar()
        setDDImFormatControl()

        If DebugImagingriumExe > 0 Then myMsgBox("LicAgreeFlag =" & My.Settings.LicAgreeFlag.ToString, MsgBoxStyle.OkOnly, APPNAME)
        ' The About dialog is shown modally with its decline button visible; the setting is read
        ' again afterward, so only a dialog that sets LicAgreeFlag to True lets startup continue.
        If My.Settings.LicAgreeFlag = False Then
            frmAboutImr.NGButton.Visible = True
            frmAboutImr.ShowDialog()
            If My.Settings.LicAgreeFlag = False Then
                If (cultureCur = "ja-JP") Then
                    myMsgBox("ご同意がないため、本ソフトウエアの起動が中止されます。", MsgBoxStyle.OkOnly, APPNAME)
                Else
                    myMsgBox("This software is closed because there is no agreement.", MsgBoxStyle.OkOnly, APPNAME)
                End If
                imrinit = False
                Exit Function
            End If
        End If

        ClipboardNum = 0
        ' -1 means no picture memory has been copied yet.
        picmemidCopy = -1

        If cultureCur = "ja-JP" Then
            lblpixcoordcol.Text = "マウス座標(x,y)->色(a,r,g,b)"
        Else
            lblpixcoordcol.Text = "mouse(x,y)->color(a,r,g,b)"
        End If


        ' Seeds the last good input path from whatever the input text box holds at this point, so
        ' ImInSel_sub can fall back to it when the box is later emptied.
        curImdisp.lastOKpath_in = tbImInFN.Text




    End Function


    ''' <summary>
    ''' Looks up three files in DirProgram and records each missing one as a bit: ImrManual.html =
    ''' 1, Interop.Shell32.dll = 4, imagingrium.dll = 8. Returns -1 to abort, 0 when all are
    ''' present, otherwise the bit sum after the user declines to close.
    ''' </summary>
    Private Function imrfilecheck(ByVal pgdir As String) As Integer
        Dim filename As String
        Dim rstr As String
        Dim fullpath As String
        Dim imr As Integer
        Dim rmsgstyle As MsgBoxStyle

        ' Each missing file adds its bit to imr and its name to rstr, joined by a comma and
        ' spaces, so one message lists all the missing files.
        filename = "ImrManual.html"
        fullpath = DirProgram & "\" & filename
        If Not (System.IO.File.Exists(fullpath)) Then
            rstr = filename
            imr = 1
        Else
            rstr = ""
            imr = 0
        End If

        filename = "Interop.Shell32.dll"
        fullpath = DirProgram & "\" & filename
        If Not (System.IO.File.Exists(fullpath)) Then
            If (rstr = "") Then
                rstr = filename
            Else
                rstr = rstr & ",   " & filename
            End If
            imr = imr + 4
        End If

        filename = "imagingrium.dll"
        fullpath = DirProgram & "\" & filename

        If Not (System.IO.File.Exists(fullpath)) Then
            If (rstr = "") Then
                rstr = filename
            Else
                rstr = rstr & ",   " & filename
            End If
            imr = imr + 8
        End If

        ' Any sum of 8 or more means the bit 8 file is missing; the user is only informed and -1
        ' is returned without a choice. For example, only that file missing gives 8, an OK-only
        ' box and -1.
        If (imr >= 8) Then
            If cultureCur = "ja-JP" Then
                rstr = rstr & vbCrLf & "が、本ソフトウエアの実行ファイルの格納場所：" & vbCrLf & DirProgram & vbCrLf & "に見つかりません。" & vbCrLf & vbCrLf & "　　　　　　終了します。"
                rmsgstyle = MsgBoxStyle.OkOnly
                Call myMsgBox(rstr, rmsgstyle, "imagingrium: ファイル・チェック・ルーチン")
            Else
                rstr = rstr & vbCrLf & "is not found in the folder:" & vbCrLf & DirProgram & "." & vbCrLf & vbCrLf & "          　This software is closing."
                rmsgstyle = MsgBoxStyle.OkOnly
                Call myMsgBox(rstr, rmsgstyle, "imagingrium: File Check Subroutine")
            End If
            imrfilecheck = -1
            Exit Function
        ElseIf (imr > 0) Then
            If cultureCur = "ja-JP" Then
                rstr = rstr & vbCrLf & "が、本ソフトウエアの実行ファイルの格納場所：" & vbCrLf & DirProgram & vbCrLf & "に見つかりません。" & vbCrLf & vbCrLf & "　　　　　　終了しますか"
                rmsgstyle = MsgBoxStyle.YesNo
                ' The function name briefly holds the message-box result so it can be compared
                ' with vbYes; the bit sum replaces it on the No path.
                imrfilecheck = myMsgBox(rstr, rmsgstyle, "imagingrium: ファイル・チェック・ルーチン")
            Else
                rstr = rstr & vbCrLf & "is not found in the folder:" & vbCrLf & DirProgram & "." & vbCrLf & vbCrLf & "             Will you close this software?"
                rmsgstyle = MsgBoxStyle.YesNo
                imrfilecheck = myMsgBox(rstr, rmsgstyle, "imagingrium: File Check Subroutine")
            End If
            If (imrfilecheck = vbYes) Then
                imrfilecheck = -1
                Exit Function
            End If
        Else
            imrfilecheck = 0
            Exit Function
        End If

        imrfilecheck = imr
    End Function


    Private Sub imrInitProcParDefult()
        ' Three parameter sets are filled: cg and ol turn their level and edge options on, while
        ' fc has every level at 0 and every option False.
        ipDef.cg.nudproclevel = 1
        ipDef.cg.cbproclevel = True
        ipDef.cg.nudgraygainctrl = 1
        ipDef.cg.nudedgelevel = 1
        ipDef.cg.cbedgelevel = True

        ipDef.ol.nudproclevel = 1
        ipDef.ol.cbproclevel = True
        ipDef.ol.nudedgelevel = 3
        ipDef.ol.cbedgelevel = True
        ipDef.fc.nudproclevel = 0
        ipDef.fc.cbproclevel = False
        ipDef.fc.nudedgelevel = 0
        ipDef.fc.cbedgelevel = False

        ' Defaults for automatic output file naming: use the input name and a process tag, no
        ' prefix or suffix text, numbered suffix off starting at 1.
        imoutfnautodefault.cbiminfn = True
        imoutfnautodefault.cbproctag = True
        imoutfnautodefault.tbprefix = ""
        imoutfnautodefault.tbsuffix = ""
        imoutfnautodefault.cbsuffix = False
        imoutfnautodefault.nudsuffix = 1

        procstep.cbimindisp = True
        procstep.cbimoutdisp = True
        procstep.cbimoutsave = False
        ' "JPG" also becomes the drag-and-drop output extension when that combo box starts empty.
        procstep.enctype = "JPG"
        procstep.jpeg_quality = 98

        ' imrInitGuiPar turns WBType 1 into the Correction radio button and CTempOrPixVal 1 into
        ' the color temperature mode with 5600 shown.
        wbdefault.WBType = 1
        wbdefault.CTempOrPixVal = 1
        wbdefault.CTemp = 5600
        wbdefault.NumPixels = 9

        ' All three channels of both white-balance gain sets start at the same value, 1024.
        rWBTem1024 = 1024
        gWBTem1024 = 1024
        bWBTem1024 = 1024
        rWBPix1024 = 1024
        gWBPix1024 = 1024
        bWBPix1024 = 1024
    End Sub

    Private Sub imrInitProcParCur()


        ' Every ipCur set starts from the matching default set; imrInitGuiPar then overwrites
        ' ipCur.cg from the controls.
        ipCur.cg = ipDef.cg
        ipCur.ol = ipDef.ol
        ipCur.fc = ipDef.fc

        ' ipp is the active parameter set and starts as the cg set.
        ipp = ipCur.cg
    End Sub

    Private Sub imrInitGuiPar()

        ' An extension already present in the box, for example one set in the designer, is kept.
        If (combDragDropOutFNExt.Text = "") Then
            combDragDropOutFNExt.Text = procstep.enctype
        End If

        ' Labels are picked by culture, with only "ja-JP" treated specially; the button color is
        ' set again here.
        If cultureCur = "ja-JP" Then

            Me.Text = APPNAME & "  Ver." & APPVER & ":  色彩処理"
            btnExe.BackColor = System.Drawing.Color.Pink

            btnExe.Text = "色彩" & vbCrLf & "処理実行"
            gbProcLevel.Text = "明るさと色の増幅"
            lblProcLevel.Text = "増幅度"
            cbProcLevel.Text = "コントラスト" & vbCrLf & "自動強調"

            gbEdgeLevel.Text = "輪郭強調"
            lblEdgeLevel.Text = "強さ"
            cbEdgeLevel.Text = "太線輪郭強調"
        Else

            Me.Text = APPNAME & "  Ver." & APPVER & ":  Color Processing"
            btnExe.BackColor = System.Drawing.Color.Pink

            btnExe.Text = "Execute Color" & vbCrLf & "Processing"
            gbProcLevel.Text = "Brightness and Color Saturation"
            lblProcLevel.Text = "Gaining"
            cbProcLevel.Text = "Auto-" & vbCrLf & "Contrast"

            gbEdgeLevel.Text = "Edge Enhancement"
            lblEdgeLevel.Text = "Strength"
            cbEdgeLevel.Text = "Wide Edge Enh."
        End If

        gbProcLevel.Visible = True
        gbEdgeLevel.Visible = True

        ' The control values override the cg defaults just assigned, so ipCur.cg reflects the
        ' form's controls rather than ipDef.cg.
        ipCur.cg.nudproclevel = nudProcLevel.Value
        ipCur.cg.cbproclevel = cbProcLevel.Checked

        ipCur.cg.nudgraygainctrl = nudGrayGainCtrl.Value
        ipCur.cg.nudedgelevel = nudEdgeLevel.Value
        ipCur.cg.cbedgelevel = cbEdgeLevel.Checked

        ' The saved choice maps 1 to CENTER, 2 to REDUCE and 3 to SUBSAMP; any other value leaves
        ' imSizeLimitType and the radio buttons as they were.
        Select Case My.Settings.rbImSizeLimitChecked
            Case 2
                imSizeLimitType = ISLTYPE.REDUCE
                rbReduce.Checked = True
            Case 3
                imSizeLimitType = ISLTYPE.SUBSAMP
                rbSubsampling.Checked = True
            Case 1
                imSizeLimitType = ISLTYPE.CENTER
                rbCenter.Checked = True
        End Select

        ' Default naming options are applied only when every naming control is unchecked or empty,
        ' so naming settings already on the form are not overwritten.
        If (cbImInFn.Checked = False And cbProcTag.Checked = False And cbSuffix.Checked = False And tbPrefix.Text = "" And tbSuffix.Text = "") Then
            btnDefaultPar_set()
        End If

        If (wbdefault.WBType = 1) Then
            rbCorrection.Checked = True
        Else
            rbEffect.Checked = True
        End If

        If (wbdefault.CTempOrPixVal = 1) Then
            rbColorTemp.Checked = True
        Else
            rbWBPixels.Checked = True
        End If
        ' Assigning Value outside the NumericUpDown's Minimum..Maximum throws, so 5600 and 9 must
        ' lie inside the designer ranges of these controls.
        nudColorTemp.Value = wbdefault.CTemp
        nudWBPixels.Value = wbdefault.NumPixels
        ' Only the input for the selected white-balance mode, with its unit label, is enabled; the
        ' other pair is disabled.
        If (rbColorTemp.Checked) Then
            nudColorTemp.Enabled = True
            lblKelvin.Enabled = True
            nudWBPixels.Enabled = False
            lblPixAv.Enabled = False
        ElseIf (rbWBPixels.Checked) Then
            nudColorTemp.Enabled = False
            lblKelvin.Enabled = False
            nudWBPixels.Enabled = True
            lblPixAv.Enabled = True
        End If

    End Sub

    Private Sub imrInitGainPar()

        GainSel = 921 'specifies full Gain process.

        ' Each in and out pair is equal, so the differences tested below are 0. For example, |0.1
        ' - 0.1| = 0 < 1e-10, giving the else branch and onoff = 0; with DynRngOffOnAuto = 0 even
        ' unequal pairs would still yield 0.
        gpar.dr.c1in = 0.1
        gpar.dr.c1out = 0.1
        gpar.dr.c2in = 0.1000000002
        gpar.dr.c2out = 0.1000000002
        gpar.dr.c3in = 0.9
        gpar.dr.c3out = 0.9
        gpar.dr.c4in = 0.8999999998
        gpar.dr.c4out = 0.8999999998
        DynRngOffOnAuto = 0

        If (Math.Abs(gpar.dr.c1in - gpar.dr.c1out) >= 0.0000000001) Or Math.Abs(gpar.dr.c2in - gpar.dr.c2out) >= 0.0000000001 Then
            If (DynRngOffOnAuto > 0) Then
                gpar.dr.onoff = 1
            Else
                gpar.dr.onoff = 0
            End If
        Else
            gpar.dr.onoff = 0
        End If
        gpar.dr.curveon = 0

        ' The weights sum to 1.0, so a gray pixel with r = g = b = 100 gives y = 100.
        gpar.coef.rk = 0.299
        gpar.coef.gk = 0.587
        gpar.coef.bk = 0.114

        ' The coefficients are passed to the library as soon as they are set, before the remaining
        ' gpar fields are filled.
        imrDLLcallModule.setrgbcoef_yfilter(gpar.coef)

        gpar.cs.norm1 = 10               '0.0 <= Hold <  cs1 is assigned to Type0.
        gpar.cs.norm2 = 80               '1.0= Sat <  cs2 is assigned to Type1.
        gpar.cs.norm3 = 90               '2.0 <= Hold <  cs3 is assigned to Type2
        gpar.cs.norm4 = 140           '3.0 <= Hold <  cs4 is assigned to Type3

        ' The sky and skin tables are filled here even though skycolorON and skincolorON are set
        ' to 0 further down.
        gpar.skycolor.h.h0 = 210.0R    'Default(210)
        gpar.skycolor.h.h1 = 180.0R    'Default(190)
        gpar.skycolor.h.h2 = 195.0R    'Default(195)
        gpar.skycolor.h.h3 = 225.0R    'Default(225)
        gpar.skycolor.h.h4 = 240.0R    'Default(240)
        gpar.skycolor.h.slopeh0 = 0.6

        'Note The S control functions are also experimental.
        gpar.skycolor.s.s0 = 0.5      'Default=0.5                 ''Note "Saturation"= Brightness (Illumination) x Saturation = ((max(r,g,b) - min(r,g,b))/(max(r,g,b) + min(r,g,b))) / 2)
        gpar.skycolor.s.s1 = 0.0      'Default=0.4
        gpar.skycolor.s.s2 = 0.3      'Default=0.35
        gpar.skycolor.s.s3 = 0.6      'Default=0.6
        gpar.skycolor.s.s4 = 0.75      'Default=0.75
        gpar.skycolor.s.slopes0 = 0.65

        gpar.skycolor.v.v0 = 254.0R       'Default=254(315), 254(205)
        gpar.skycolor.v.v1 = 200.0R     'Default=200
        gpar.skycolor.v.v2 = 220.0R     'Default=200
        gpar.skycolor.v.v3 = 255.0R     'Default=255
        gpar.skycolor.v.v4 = 300.0R     'Default=300
        gpar.skycolor.v.slopev0 = 0.75

        gpar.skincolor.h.h0 = 17.5R    'Default(205)
        gpar.skincolor.h.h1 = 17.0R    'Default(190)
        gpar.skincolor.h.h2 = 18.0R    'Default(195)
        gpar.skincolor.h.h3 = 25.0R    'Default(205)
        gpar.skincolor.h.h4 = 35.0R    'Default(240)
        gpar.skincolor.h.slopeh0 = 0.98

        'Note The S control functions are also experimental.
        gpar.skincolor.s.s0 = 0.4      'Default=0.5
        gpar.skincolor.s.s1 = 0.15      'Default=0.4
        gpar.skincolor.s.s2 = 0.35      'Default=0.35
        gpar.skincolor.s.s3 = 0.6      'Default=0.6
        gpar.skincolor.s.s4 = 0.75      'Default=0.75
        gpar.skincolor.s.slopes0 = 0.7

        gpar.skincolor.v.v0 = 255.0R       'Default=254
        gpar.skincolor.v.v1 = 28.0R       'Default=60(30,40)
        gpar.skincolor.v.v2 = 100.0R       'Default=100
        gpar.skincolor.v.v3 = 255.0R      'Default=255
        gpar.skincolor.v.v4 = 300.0R      'Default=300
        gpar.skincolor.v.slopev0 = 1.0

        'kg2,cp2 were 1.6 and 0.0
        gpar.gc.kg0 = 1.4          'Default(1.6)
        gpar.gc.c1 = 0.2           'Default(0.2)
        gpar.gc.kg1 = 1.4          'Default(1.6)  
        gpar.gc.c2 = 0.4           'Default(0.4)
        gpar.gc.kg2 = 1.2         'Default(1.4)  
        gpar.gc.cp2 = 0.5         'Default(0.0)
        gpar.gc.nrep = 1

        gpar.gccmax.kg0 = 1.6          'Default(1.6)
        gpar.gccmax.c1 = 0.2           'Default(0.2)
        gpar.gccmax.kg1 = 1.6          'Default(1.6)  
        gpar.gccmax.c2 = 0.4           'Default(0.4)
        gpar.gccmax.kg2 = 1.3         'Default(1.4)  
        gpar.gccmax.cp2 = 1.0         'Default(0.0)
        gpar.gccmax.nrep = 1

        gpar.gcrgbctrl.kg0 = 1.6          'Default(1.6)
        gpar.gcrgbctrl.c1 = 0.2           'Default(0.2)
        gpar.gcrgbctrl.kg1 = 1.6          'Default(1.6)  
        gpar.gcrgbctrl.c2 = 0.4           'Default(0.4)
        gpar.gcrgbctrl.kg2 = 1.4         'Default(1.4)  
        gpar.gcrgbctrl.cp2 = 0.0         'Default(0.0)
        gpar.gcrgbctrl.nrep = 1

        'In experimantal opeations, the value of kg1= originary 0.85, c2=0.4, kg2=0.95, cp2=0.2*0.74(=-0.15) were used.
        gpar.gcshd.kg0 = 0.6 'Default(0.15)
        gpar.gcshd.c1 = 0.2           'Default(0.2)
        gpar.gcshd.kg1 = 0.85 'Default(0.85)
        gpar.gcshd.c2 = 0.4           'Default(0.4)
        gpar.gcshd.kg2 = 0.95          'Default(0.95)
        gpar.gcshd.cp2 = -0.16 'Default(-0.15)
        gpar.gcshd.nrep = 1


        gpar.skycolorON = 0
        gpar.skincolorON = 0

        ' 3 * 256 = 768.
        gpar.suppress = 3 * 256
        gpar.y1suppress = 80
        gpar.y2suppress = 128
        gpar.n1suppress = 10
        gpar.n2suppress = 60
        gpar.ShadowType = SHADOWYONLY
        gpar.sharpen = 2
        gpar.edgethresh = 8
        gpar.divforlap7x7 = 0
        gpar.isolatethresh = 2048
        ' 512 * 32 = 16384; this is a separate global from gpar.divforlap7x7, which stays 0.
        DivisorForLap7x7filter = 512 * 32

    End Sub

    Private Sub frmImrMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim imr As Integer

        ' After a failed startup the form closes without asking, closing only the companion form.
        If (imrInitFalse = True) Then
            frmImrJporEn.closefrmImrJporEnflag = True
            frmImrJporEn.Close()
            Exit Sub
        End If

        ' When no confirmation is needed, imr is set to vbOK so the shared closing path below
        ' runs.
        If necessaryToConfirmExitingThisSoftware = True Then

            If (cultureCur = "ja-JP") Then
                imr = myMsgBox("終了してよろしいですか。", MsgBoxStyle.OkCancel, APPNAME)
            Else
                imr = myMsgBox("Will you close this application?", MsgBoxStyle.OkCancel, APPNAME)
            End If

        Else
            imr = vbOK
        End If

        If imr <> vbOK Then 'Operator selected 'Cancel' IN the MsgBox, so do not Me.CLOSE.
            'As right way to stop the closing of this form, set the "TRUE" to the e.cancel. "E.CANCEL=TRUE" must be set,
            ' though, this form is hidden by the module frmImrJporEn as the result of the cancel of the process of closing
            ' this form, to avoid the closing of the form frmImrJporEn which is a sub form of this form (Me.)
            frmImrJporEn.Visible = False
            ' Hiding the companion form and canceling the event leaves both forms open but the
            ' companion one out of view.
            frmImrJporEn.ShowInTaskbar = False
            e.Cancel = True
        Else

            If (curImdisp.picmemid_in >= 0) Then
                ' The input text box gets the path of the loaded input picture, if one is loaded,
                ' before the forms close.
                If (PicshowNewLoaded(curImdisp.picmemid_in) > 0) Then
                    tbImInFN.Text = PicshowNew(curImdisp.picmemid_in).pathname
                End If
            End If
            ' The flag is set before both Close calls on the companion form, here and in the
            ' failed-startup path.
            frmImrJporEn.closefrmImrJporEnflag = True
            frmImrJporEn.Close()
        End If
    End Sub

    Private Sub btnImInSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImInSel.Click
        ' The button and the menu item share one routine, so both open the dialog in the same way.
        Call ImInSel_sub()
    End Sub

    Private Sub ImInSelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImInSelToolStripMenuItem.Click
        Call ImInSel_sub()
    End Sub

    Private Sub ImInSel_sub()
        Dim fn As String
        Dim imr As Integer

        ' Line breaks and outer spaces are removed before the path is classified.
        fn = DelCRLF(tbImInFN.Text)
        fn = Trim(fn)
        ' An empty box falls back to the last good path, or to the default image in the program
        ' folder when none is recorded.
        If (fn = "") Then
            If (curImdisp.lastOKpath_in = "") Then
                fn = DirProgram & "\imagingrium.jpg"
            Else
                fn = curImdisp.lastOKpath_in
            End If
        End If

        ' A result of 0 or more is a picture slot whose stored path is used; negative results are
        ' isPicmemidFnDir codes.
        imr = fn2picmemid(fn)
        If (0 <= imr) Then
            fn = PicshowNew(imr).pathname
            OpenFileDialog1.InitialDirectory = fn
            OpenFileDialog1.FileName = fn
        Else
            If (imr = isPicmemidFnDir.FnImNo) Then
                OpenFileDialog1.InitialDirectory = fn
                OpenFileDialog1.FileName = fn
            ElseIf (imr = isPicmemidFnDir.FnImYes) Then
                OpenFileDialog1.InitialDirectory = fn
                OpenFileDialog1.FileName = fn
            ElseIf (imr = isPicmemidFnDir.DirYes) Then
                ' For an existing directory the dialog opens in that directory with the last path
                ' part as the file name.
                OpenFileDialog1.InitialDirectory = fnCorrectDirNameOnly_woyen(fn)
                OpenFileDialog1.FileName = fnOnly(fn)
            ElseIf (imr = isPicmemidFnDir.DirNo) Then
                ' A path that does not exist falls back to the last good input file, or else to
                ' the default image in the program folder.
                If (File.Exists(curImdisp.lastOKpath_in)) Then
                    OpenFileDialog1.InitialDirectory = curImdisp.lastOKpath_in
                    OpenFileDialog1.FileName = curImdisp.lastOKpath_in
                Else
                    OpenFileDialog1.InitialDirectory = DirProgram
                    OpenFileDialog1.FileName = "imagingrium.jpg"
                End If
            End If
        End If

        If cultureCur = "ja-JP" Then
            OpenFileDialog1.Title = " 入力画像ファイルを指定してください"
            OpenFileDialog1.Filter = "画像(*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif)|*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif" & _
                "|画像(*.gif;*.ico;*.jpg)|*.gif;*.ico;*.jpg" & _
                "|画像(*.bmp)|*.bmp" & _
                "|画像(*.png;*.tif)|*.png;*.tif" & _
                "|すべてのファイル(*.*)|*.*"
        Else
            OpenFileDialog1.Title = " Select Input Image File"
            OpenFileDialog1.Filter = "Images(*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif)|*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif" & _
                "|Images(*.gif;*.ico;*.jpg)|*.gif;*.ico;*.jpg" & _
                "|Images(*.bmp)|*.bmp" & _
                "|Images(*.png;*.tif)|*.png;*.tif" & _
                "|All Files(*.*)|*.*"
        End If
        ' FilterIndex is 1-based: the processing types start on the first image filter, while
        ' FILECOPY starts on the fifth, all files. Other types keep the previous index.
        Select Case imProcType

            Case IPTYPE.CGAIN, IPTYPE.OUTLINE, IPTYPE.WHITEBALANCE

                OpenFileDialog1.FilterIndex = 1

            Case IPTYPE.FILECOPY

                OpenFileDialog1.FilterIndex = 5
        End Select

        ' The flag is True only while the modal dialog is open; the dialog result is not read here
        ' because a chosen file is handled in FileOk.
        imrFileNameDialogOpen = True
        OpenFileDialog1.ShowDialog()
        imrFileNameDialogOpen = False
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim fn As String
        Dim imstate As PicSt
        Dim imnum As Integer
        Dim imwidth As Integer
        Dim imheight As Integer
        fn = OpenFileDialog1.FileName
        ' The chosen path goes into the input box before it is checked, so the box holds it even
        ' if the check reports a problem.
        tbImInFN.Text = fn
        ' The result is kept in imfileinfo_priv. The number, width and height are not used here.
        imfileinfo_priv = checkpicstate(fn, imstate, imnum, imwidth, imheight)
        tbImFileInfo_write(imstate, imfileinfo_priv)
    End Sub

    Private Sub tbImFileInfo_write_no_arg()
        Dim imstate As PicSt
        Dim imnum As Integer
        Dim imwidth As Integer
        Dim imheight As Integer
        Dim imfileinfo As String
        ' Works like FileOk but reads the path from the input box and keeps the state string
        ' local, so imfileinfo_priv is unchanged.
        imfileinfo = checkpicstate(tbImInFN.Text, imstate, imnum, imwidth, imheight)
        tbImFileInfo_write(imstate, imfileinfo)
    End Sub
End Class
