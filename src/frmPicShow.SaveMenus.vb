' Handles a picture window's view-sync, pixel-value and save menus: copying zoom, size and scroll
' offset to other windows showing an image of the same size, opening the pixel-value window, and
' saving the image whole or trimmed to a rectangle. A save menu click sets
' imTrimmingForSaveOrNewImON, and for the framing variants first calls getxywhRect, which pumps
' messages while frmRectSetting is open. imSave then resolves the target path, shows
' SaveFileDialog1 unless NoSaveFileDialog is set, and dispatches on the upper-cased extension to
' Save_Image, save_gif or save_jpeg. Shared state includes pathname, picmemid,
' xRect/yRect/wRect/hRect, ImQualityBeSet and imSave_priv, so calls must run in this order.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO

Imports System.Runtime.InteropServices
Imports priviria.imrModule

Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Walks every slot below Picnumnext, maps it to a window id with picnum2picmemid_check, and
    ''' pushes this window's zoom, size, colour and scroll offset onto each other non-minimized
    ''' window whose original image size (Wimorg, Himorg) equals this one's. OWdisp also copies the
    ''' screen position, so the windows stack exactly.
    ''' </summary>
    Private Sub picsameszpszmCall(ByVal OWdisp As Boolean)
        Dim pcBackColor As System.Drawing.Color
        Dim pcs As Integer
        Dim pb2num As Integer
        Dim pb2id As Integer
        Dim picmemid_In As Integer
        Dim wstateint As Integer

        ' The back colour is saved to My.Settings before the loop, so it is stored even when no
        ' other window matches.
        pcBackColor = PicshowNew(picmemid).BackColor
        My.Settings.BackColor = pcBackColor
        For pcs = 0 To Picnumnext - 1
            picmemid_In = picnum2picmemid_check(pcs)
            ' A negative id marks a slot with no live window; the window's own id is skipped so it
            ' is not copied onto itself.
            If picmemid_In <> picmemid And picmemid_In >= 0 Then
                wstateint = PicshowNew(picmemid_In).WindowState
                'synchronizes a form (frmPicShow) showing an image of the same size as the current one
                If PicshowNew(picmemid_In).Wimorg = Wimorg _
                  And PicshowNew(picmemid_In).Himorg = Himorg _
                  And wstateint <> FormWindowState.Minimized Then
                    With PicshowNew(picmemid_In)
                        .pb1disp_zoom = pb1disp_zoom
                        .Focus()
                        .Refresh()
                        .WHformaxSet(pb1Width, pb1Height)
                        ' Without OWdisp the target keeps its own location and only takes this
                        ' window's width and height.
                        If OWdisp Then
                            .Left = Me.Left
                            .Top = Me.Top
                        End If
                        .Width = Me.Width
                        .Height = Me.Height
                        .BackColor = pcBackColor
                        .Panel1.BackColor = pcBackColor
                        .pb1Left = pb1Left
                        .pb1Top = pb1Top
                        ' The zoom already in force keeps its paint from re-centring the copied offset.
                        .pb1zm = pb1zm : .pb1DrawLeftClickDownON = True
                        ' The state is copied only toward maximized; a normal-sized source never
                        ' restores a maximized target.
                        If Me.WindowState = FormWindowState.Maximized Then
                            .WindowState = Me.WindowState
                        End If
                        ' Entries run from 1 to pb2Zordernum - 1, so index 0 of pb2Zorder2pb2id is
                        ' never visited; an overlay is repainted here only when setpb2ZoomIfShown
                        ' reports True.
                        For pb2num = 1 To .pb2Zordernum - 1
                            pb2id = .pb2Zorder2pb2id(pb2num)
                            If pb2id >= 0 Then
                                If .setpb2ZoomIfShown(pb2id) Then
                                    .pb2(pb2id).Refresh()
                                End If
                            End If
                        Next pb2num
                        .Visible = True
                        .Focus()
                        .pb1.Refresh()
                        ' After the target is made visible and focused, pb1 and every listed
                        ' overlay are painted again so they draw at the new size.
                        For pb2num = 1 To .pb2Zordernum - 1
                            pb2id = .pb2Zorder2pb2id(pb2num)
                            .pb2(pb2id).Refresh()
                        Next pb2num
                    End With
                End If
            End If

        Next pcs
        ' The loop moved focus to each target in turn, so focus returns to this window and its own
        ' picture and overlays are repainted last.
        With PicshowNew(picmemid)
            .Focus()
            pb1.Refresh()
            For pb2num = 1 To .pb2Zordernum - 1
                pb2id = .pb2Zorder2pb2id(pb2num)
                pb2(pb2id).Refresh()
            Next pb2num
        End With
    End Sub

#Region "Pixel Value display and its appendices"

    ''' <summary>
    ''' A new frmPixVal bound to picmemid is created only while PixvalnewON is False; otherwise the
    ''' existing one is brought forward. The flag is not changed here.
    ''' </summary>
    Private Sub ShowPixValToolStripMenuItem_Click( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ShowPixValToolStripMenuItem.Click

        If PixvalnewON = False Then 'pixel val setting
            PixvalNew(picmemid) = New frmPixVal
            PixvalNew(picmemid).picmemid = picmemid
            PixvalNew(picmemid).Show()

        Else  'pixel val already set
            PixvalNew(picmemid).Activate()
        End If
    End Sub

    Private Sub CancelToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CancelToolStripMenuItem.Click
    End Sub

#End Region

#Region "Saving Formed Image as a specified file"

    ''' <summary>
    ''' Shows frmImQuality modally for GIF and saves only if ImQualityBeSet is True afterwards;
    ''' otherwise the result stays at its default False. The wait cursor on frmImrMain is restored
    ''' on both paths.
    ''' </summary>
    Private Function save_gif(ByVal fn As String, _
                                                      ByVal owflag As Boolean) As Boolean
        Dim current_cursor As System.Windows.Forms.Cursor

        current_cursor = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor

        frmImQuality.frmSet("GIF")
        frmImQuality.ShowDialog()

        If ImQualityBeSet Then
            save_gif = Save_Image(fn, 8192, owflag, Gif_quality)
        End If

        frmImrMain.Cursor = current_cursor
        Exit Function
    End Function

    ''' <summary>
    ''' Same flow as save_gif but for JPEG, passing Jpeg_quality and the JPEG numeric argument to
    ''' Save_Image.
    ''' </summary>
    Private Function save_jpeg(ByVal fn As String, _
                                                       ByVal owflag As Boolean) As Boolean

        Dim current_cursor As System.Windows.Forms.Cursor

        current_cursor = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor

        frmImQuality.frmSet("JPG")
        frmImQuality.ShowDialog()

        If ImQualityBeSet Then
            save_jpeg = Save_Image(fn, 16384, owflag, Jpeg_quality)
        End If

        frmImrMain.Cursor = current_cursor
        Exit Function
    End Function

    ''' <summary>
    ''' Clearing the trimming flag makes imSave write the whole image and lets it refresh the main
    ''' window's file info afterwards; the other plain format handlers below do the same.
    ''' </summary>
    Private Sub BmpToolStripMenuItem_Click( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BmpToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".bmp")

    End Sub

    Private Sub GifToolStripMenuItem_Click( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles GifToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".gif")

    End Sub

    Private Sub IcoToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles IcoToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".ico")

    End Sub

    Private Sub JpegToolStripMenuItem_Click_1( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles JpegToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".jpg")

    End Sub

    Private Sub PngToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles PngToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".png")

    End Sub

    Private Sub TifToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TifToolStripMenuItem.Click

        imTrimmingForSaveOrNewImON = False
        imSave(".tif")

    End Sub

    ''' <summary>
    ''' Computes the image-coordinate rectangle visible in Panel1 and shows it in this window's
    ''' pixel-value label. PixvalNew(picmemid) must already exist.
    ''' </summary>
    Public Sub getxywhdispForPixVal()
        Dim pb1Wdisp, pb1Hdisp As Integer

        Dim pb1parentWdisp, pb1parentHdisp As Integer

        ' The visible span is the smaller of the picture box and its panel, so a picture smaller
        ' than the panel is not counted past its edge.
        If Me.pb1Width < Me.Panel1.Width Then
            pb1parentWdisp = Me.pb1Width
        Else
            pb1parentWdisp = Me.Panel1.Width
        End If

        If Me.pb1Height < Me.Panel1.Height Then
            pb1parentHdisp = Me.pb1Height
        Else
            pb1parentHdisp = Me.Panel1.Height
        End If

        pb1Wdisp = pb1parentWdisp
        pb1Hdisp = pb1parentHdisp

        Dim xleft, yupper As Integer
        Dim xright, ylower As Integer

        ' pb1Left and pb1Top are zero or negative while scrolled, so negating them gives the first
        ' visible zoomed pixel.
        xleft = (-Me.pb1Left)
        yupper = (-Me.pb1Top)

        Me.xDisp = ximfromzoom(xleft)
        Me.yDisp = yimfromzoom(yupper)

        ' The width counts both end pixels: with pb1Left = -200, Panel1 width 300 and pb1Width
        ' 1000, zoomed columns 200..499 are visible, and wDisp is the image column of 499 minus
        ' that of 200, plus one.
        xright = xleft + pb1Wdisp - 1
        Me.wDisp = ximfromzoom(xright) - Me.xDisp + 1
        ylower = yupper + pb1Hdisp - 1
        Me.hDisp = yimfromzoom(ylower) - Me.yDisp + 1

        ' Only "ja-JP" gets the Japanese label; every other culture gets English.
        If cultureCur = "ja-JP" Then
            PixvalNew(picmemid).lblFrame.Text = _
            "枠左上" & CStr(Me.xDisp) & "," & CStr(Me.yDisp) & _
            "サイズ" & CStr(Me.wDisp) & "," & CStr(Me.hDisp)
        Else
            PixvalNew(picmemid).lblFrame.Text = _
            "Upper Left:" & CStr(Me.xDisp) & "," & CStr(Me.yDisp) & _
            " Size:" & CStr(Me.wDisp) & "," & CStr(Me.hDisp)
        End If

    End Sub

    'getxywhRect
    'returns TRUE if 4 parameters (xRect yRect wRect hRect) have been fixed
    'and returns FALSE when it is not or stopped
    '
    Public Function getxywhRect(ByVal change_xywhRect_flag As Boolean, _
                            ByVal whatistheRectfor As Integer) As Boolean
        'whatistheRectfor=1 :Rectangle to save
        'whatistheRectfor=2 :Rectangle for a new image
        'whatistheRectfor=3 :Rectangle to save and Smaller Rectanglular Region

        Dim pb1parentWdisp, pb1parentHdisp As Integer
        ' The visible-area arithmetic below matches getxywhdispForPixVal but writes into xRect,
        ' yRect, wRect and hRect.
        Dim pb1Wdisp, pb1Hdisp As Integer
        Dim xleftzoom, yupperzoom As Integer

        Dim xleft, yupper As Integer
        Dim xright, ylower As Integer

        Dim strmsg As String

        ' A non-negative frmRectSetting_picmemid means a rectangle is already being set in some
        ' window, so the user is warned, sent to that form, and False is returned with the
        ' rectangle untouched.
        If frmRectSetting_picmemid >= 0 Then
            'this is a setting period
            If cultureCur = "ja-JP" Then
                strmsg = "矩形設定中です。"
                myMsgBox(strmsg, MsgBoxStyle.OkOnly, APPNAME)
            Else
                strmsg = "A region is already being set."
                myMsgBox(strmsg, MsgBoxStyle.OkOnly, APPNAME)
            End If
            frmRectSetting.Activate()
            getxywhRect = False
            Exit Function
        End If

        If Me.pb1Width < Me.Panel1.Width Then
            pb1parentWdisp = Me.pb1Width
        Else
            pb1parentWdisp = Me.Panel1.Width
        End If

        If Me.pb1Height < Me.Panel1.Height Then
            pb1parentHdisp = Me.pb1Height
        Else
            pb1parentHdisp = Me.Panel1.Height
        End If

        ' Mode 3 keeps a rectangle set earlier when it has non-zero size and a non-negative
        ' origin; otherwise it falls back to the visible area.
        If whatistheRectfor = 3 Then
            If wRect = 0 Or hRect = 0 Or xRect < 0 Or yRect < 0 Then
                pb1Wdisp = pb1parentWdisp
                pb1Hdisp = pb1parentHdisp

                xleftzoom = (-Me.pb1Left)
                yupperzoom = (-Me.pb1Top)

                xleft = ximfromzoom(xleftzoom)
                yupper = yimfromzoom(yupperzoom)

                xright = xleftzoom + pb1Wdisp - 1
                xright = ximfromzoom(xright)
                ylower = yupperzoom + pb1Hdisp - 1
                ylower = yimfromzoom(ylower)

                Me.xRect = xleft
                Me.yRect = yupper
                Me.wRect = xright - Me.xRect + 1
                Me.hRect = ylower - Me.yRect + 1
            Else
                Me.xRect = Me.xRect
                Me.yRect = Me.yRect
                Me.wRect = Me.wRect
                Me.hRect = Me.hRect
            End If

        Else
            ' Modes 1 and 2 always start from the currently visible area, discarding any earlier
            ' rectangle.
            pb1Wdisp = pb1parentWdisp
            pb1Hdisp = pb1parentHdisp

            xleftzoom = (-Me.pb1Left)
            yupperzoom = (-Me.pb1Top)

            xleft = ximfromzoom(xleftzoom)
            yupper = yimfromzoom(yupperzoom)

            xright = xleftzoom + pb1Wdisp - 1
            Me.wRect = ximfromzoom(xright) - xleft + 1
            ylower = yupperzoom + pb1Hdisp - 1
            Me.hRect = yimfromzoom(ylower) - yupper + 1

            Me.xRect = xleft
            Me.yRect = yupper
        End If


        ' With the flag False no dialog is shown and True is returned at once, with the rectangle
        ' equal to the visible area.
        If change_xywhRect_flag = True Then
            Select Case whatistheRectfor
                Case 1 'whatistheRectfor=1 :Rectangle to save
                    If cultureCur = "ja-JP" Then
                        ' Window numbers shown to the user are one-based and two digits wide, so
                        ' picnum 0 gives "IM01" in the title.
                        frmRectSetting.Text = "画像" & Format(picnum + 1, "00") & _
                                        ": 保存矩形領域設定"
                    Else
                        frmRectSetting.Text = "IM" & _
                                        Format(picnum + 1, "00") & _
                                        ": " & "Rectangle Region to Save"
                    End If
                Case 2, 3 'whatistheRectfor=2 :Rectangle for a new image whatistheRectfor=3 :Rectangle to save and Smaller Rectanglular Region
                    If cultureCur = "ja-JP" Then
                        frmRectSetting.Text = "画像" & Format(picnum + 1, "00") & _
                                            ": トリミング画像生成"
                    Else
                        frmRectSetting.Text = "IM" & _
                                            Format(picnum + 1, "00") & _
                                            ": " & "Image Trimming"
                    End If
            End Select

            ' frmRectSetting is shown modeless, and this method then pumps messages until
            ' frmRectSetting_picmemid drops below zero, which nothing here sets. An exception
            ' inside the loop is swallowed and ends the wait.
            frmRectSetting.picmemid = picmemid
            frmRectSetting.Show()
            Try
                While frmRectSetting_picmemid >= 0  'setting period
                    My.Application.DoEvents()
                End While
            Catch ex As Exception
            End Try
            ' The outcome comes from xywhRectFixedOK, read after the form closes, not from the
            ' loop.
            frmRectSetting.Close()
            getxywhRect = xywhRectFixedOK

        Else
            getxywhRect = True
        End If

    End Function

    Private Sub BmpFramingToolStripMenuItem_Click( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles BmpFramingToolStripMenuItem.Click

        ' The trimming flag is set only after the rectangle is confirmed, so a cancelled rectangle
        ' saves nothing. The flag stays True until a plain save clears it; the other framing
        ' handlers work the same way.
        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".bmp")
        End If

    End Sub

    Private Sub GifFramingToolStripMenuItem_Click( _
    ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles GifFramingToolStripMenuItem.Click

        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".gif")
        End If

    End Sub

    Private Sub IcoFramingToolStripMenuItem1_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles IcoFramingToolStripMenuItem.Click

        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".ico")
        End If

    End Sub

    Private Sub JpegFramingToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles JpegFramingToolStripMenuItem.Click

        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".jpg")
        End If

    End Sub

    Private Sub PngFramingToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles PngFramingToolStripMenuItem.Click

        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".png")
        End If

    End Sub

    Private Sub TifFramingToolStripMenuItem_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TifFramingToolStripMenuItem.Click

        If getxywhRect(True, 1) Then
            imTrimmingForSaveOrNewImON = True
            imSave(".tif")
        End If

    End Sub

    ''' <summary>
    ''' Saves the image in the format of ext and returns True on success. When
    ''' imTrimmingForSaveOrNewImON is True the info box update at the end is skipped.
    ''' </summary>
    Public Function imSave(ByVal ext As String) As Boolean

        Dim current_cursor As Cursor
        Dim dialogresFlag As DialogResult

        Dim pfn As String
        Dim amsgbox As Integer
        Dim strmsg As String

        Dim pcstate, pcnum, pcwidth, pcheight As Integer

        pfn = fnPathOnly(pathname)
        ' If the folder of pathname is gone, the user may keep going with pathname rebuilt under
        ' the new extension, or cancel; cancelling returns False before the cursor or the dialog
        ' flag is touched.
        If Directory.Exists(pfn) = False Then  'directory name errror
            If cultureCur = "ja-JP" Then
                strmsg = "ファイルの指定場所が存在しません。" & vbCrLf & "指定場所を変更しますか。"
                amsgbox = myMsgBox(strmsg, _
                                    MsgBoxStyle.OkCancel, _
                                    "imr: ファイルパスエラー")
            Else
                strmsg = "The selected file place doesn't exist." & vbCrLf & _
                "Will you change it?"
                amsgbox = myMsgBox(strmsg, _
                                    MsgBoxStyle.OkCancel, _
                                    "imr: file path error")
            End If

            If amsgbox = MsgBoxResult.Ok Then
                pathname = fnYenYen2Yen(pathname)
                strmsg = fnOnly(pathname)
                pfn = fnDelExtension(strmsg) & ext
                pathname = fnPathExitingOnly(pathname) & "\" & pfn
            Else
                imSave = False
                Exit Function
            End If
        End If

        Dim fmname As String

        current_cursor = frmImrMain.Cursor
        frmImrMain.Cursor = Cursors.WaitCursor


        ' imrFileNameDialogOpen stays True for the whole dialog-and-save span and is cleared on
        ' every exit path after this point.
        imrFileNameDialogOpen = True

        Try
            ' NoSaveFileDialog = 0 shows the dialog; any other value skips it and treats the save
            ' as confirmed.
            If NoSaveFileDialog = 0 Then
                frmImrMain.SaveFileDialog1.InitialDirectory = fnPathOnly(pathname)

                fmname = fnOnly(pathname)
                frmImrMain.SaveFileDialog1.FileName = fnDelExtension(fmname) & ext

                If cultureCur = "ja-JP" Then
                    frmImrMain.SaveFileDialog1.Title = " 名前を付けて保存"
                    frmImrMain.SaveFileDialog1.Filter = _
                            "画像" & "(*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif)|*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif" & _
                            "|" & "画像" & "(*.bmp;*.gif;*.ico;*.png;*.tif)|*.bmp;*.gif;*.ico;*.png;*.tif" & _
                            "|" & "画像" & "(*.bmp)|*.bmp" & _
                            "|" & "画像" & "(*.gif)|*.gif" & _
                            "|" & "画像" & "(*.ico)|*.ico" & _
                            "|" & "画像" & "(*.jpg)|*.jpg" & _
                            "|" & "画像" & "(*.png)|*.png" & _
                            "|" & "画像" & "(*.tif)|*.tif" & _
                            "|" & "すべてのファイル" & "(*.*)|*.*"
                Else
                    frmImrMain.SaveFileDialog1.Title = " Save File As ..."
                    frmImrMain.SaveFileDialog1.Filter = _
                            "Images" & "(*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif)|*.bmp;*.gif;*.ico;*.jpg;*.png;*.tif" & _
                            "|" & "Images" & "(*.bmp;*.gif;*.ico;*.png;*.tif)|*.bmp;*.gif;*.ico;*.png;*.tif" & _
                            "|" & "Images" & "(*.bmp)|*.bmp" & _
                            "|" & "Images" & "(*.gif)|*.gif" & _
                            "|" & "Images" & "(*.ico)|*.ico" & _
                            "|" & "Images" & "(*.jpg)|*.jpg" & _
                            "|" & "Images" & "(*.png)|*.png" & _
                            "|" & "Images" & "(*.tif)|*.tif" & _
                            "|" & "All files" & "(*.*)|*.*"
                End If
                ' Filter index 1 picks the first entry, which lists all six save formats.
                frmImrMain.SaveFileDialog1.FilterIndex = 1
                If DebugImagingriumExe > 0 Then
                    myMsgBox("Just before SaveFileDialog1.ShowDialog()", MsgBoxStyle.OkOnly, APPNAME)
                End If
                dialogresFlag = frmImrMain.SaveFileDialog1.ShowDialog()
            Else 'NoSaveFileDialog=1 ---> No SaveFileDialog
                If DebugImagingriumExe > 0 Then
                    myMsgBox("No SaveFileDialog", MsgBoxStyle.OkOnly, APPNAME)
                End If
                dialogresFlag = DialogResult.OK
            End If ' If NoSaveFileDialog = 0 Then  

            If DebugImagingriumExe > 0 Then
                myMsgBox("dialogresFlag=" & CStr(dialogresFlag), MsgBoxStyle.OkOnly, APPNAME)
            End If

        Catch ex As Exception
            myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
            imSave = False
            frmImrMain.Cursor = current_cursor
            imrFileNameDialogOpen = False
            Exit Function
        End Try

        Dim filename1 As String
        Dim sfext As String
        If dialogresFlag = Windows.Forms.DialogResult.OK Then
            If NoSaveFileDialog = 0 Then
                filename1 = frmImrMain.SaveFileDialog1.FileName
            Else
                ' Without a dialog, the stored path keeps its name and folder but takes ext as its
                ' extension.
                filename1 = fnDelExtension(pathname) & ext
            End If

            If DebugImagingriumExe > 0 Then
                myMsgBox("fn=" & filename1, MsgBoxStyle.OkOnly, APPNAME)
            End If

            ' Upper-casing the chosen file's extension makes the format match case-insensitive, so
            ' a name picked in the dialog can override ext, e.g. "photo.Png" saves as PNG even
            ' from the BMP menu.
            sfext = UCase(fnExtension(filename1))

            Select Case sfext

                Case "BMP"
                    ' Each direct Save_Image call passes True for overwrite and -1 for quality;
                    ' only GIF and JPEG go through the quality dialog.
                    imSave_priv = Save_Image(filename1, 4096, True, -1)

                Case "GIF"
                    imSave_priv = save_gif(filename1, True)

                Case "PNG"
                    imSave_priv = Save_Image(filename1, 24576, True, -1)

                Case "TIF"
                    imSave_priv = Save_Image(filename1, 20480, True, -1)

                Case "JPG", "JPEG", "JPE", "JFIF"
                    imSave_priv = save_jpeg(filename1, True)

                Case "ICO"
                    imSave_priv = Save_Image(filename1, 12288, True, -1)

                ' An unrecognized extension saves nothing, and the 0 becomes a False result.
                Case Else
                    imSave_priv = 0
            End Select

            If DebugImagingriumExe > 0 Then
                myMsgBox("end of SaveFileDialog1_FileOk()", MsgBoxStyle.OkOnly, APPNAME)
            End If
            imSave = imSave_priv

        Else ' SaveFileDialog1.ShowDialog() is not OK
            If DebugImagingriumExe > 0 Then
                myMsgBox("SaveFileDialog1.ShowDialog() NG", MsgBoxStyle.OkOnly, APPNAME)
            End If
            imSave = False
        End If

        ' The main window's file-info box is refreshed only when this window is the one curImdisp
        ' tracks and a whole-image save succeeded.
        If curImdisp.picmemid_in = picmemid Then
            If imSave AndAlso Not imTrimmingForSaveOrNewImON Then
                With frmImrMain
                    .tbImFileInfo.Text = .checkpicstate(picname, pcstate, pcnum, pcwidth, pcheight)
                    .addDPI2tbImFileInfo(picmemid)
                End With
            End If
        End If

        imrFileNameDialogOpen = False
        frmImrMain.Cursor = current_cursor

    End Function

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

#End Region

End Class
