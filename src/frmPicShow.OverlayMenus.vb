' Handles the context-menu actions for the overlay picture boxes in the pb2 array that float over
' the main picture box pb1: fixing an overlay into the background, deleting it, restacking it,
' copying and pasting through the clipboard, trimming, and opening the colour and pixel dialogs.
' Stacking is kept in two mirror tables. pb2ZorderfromPb2id maps an overlay id to its rank, and
' pb2Zorder2pb2id maps a rank back to the id. Rank 1 is the bottom and pb2Zordernum - 1 is the
' top, so every close or reorder must update both tables together. Fixing an overlay first saves
' the covered part of pb1 into cbuf_pb1imroi_backup, and pb1imbeforeFixingBack can later put it
' back while pb1roiforPb2fixON is set. pb2_Paint fills an overlay's see-through area with pb1 and
' the overlays ranked below it, then passes a refresh upward through the ranks.
Partial Public Class frmPicShow
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Bakes the selected overlay into the background image. Both rectangles are in image pixels:
	''' r1 is the overlay at its image position, and r2 is the whole original image. As used here,
	''' rIsectC is the shared area in background coordinates and rIsectM is the same area inside the
	''' overlay image. For example, a 100x80 overlay at (-20,10) on a 640x480 image gives rIsectC =
	''' (0,10,80,80) and rIsectM = (20,0,80,80). When the two do not overlap, nothing changes.
	''' </summary>
	Private Sub FixPb2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixPb2ToolStripMenuItem.Click
		Dim pb As System.Windows.Forms.PictureBox
		Dim ans As Integer
		Dim rOverlap As Boolean
		Dim r1, r2, rIsectC, rIsectM As imrModule.imrRECTSTR
		Dim g As System.Drawing.Graphics
		Dim bufsize As Integer
		If cultureCur = "ja-JP" Then
			ans = imrModule.myMsgBox("画像を背景画像に固定しますか。" & Chr(13) & Chr(10) & _
			"固定後、Ctrl+X で固定した画像が消えます。", vbOKCancel, APPNAME)
		Else
			ans = imrModule.myMsgBox("Will you fix the image on the back ground image?" & Chr(13) & Chr(10) & _
			"After its fixing, Ctrl+X makes the fixed image be deleted.", vbOKCancel, APPNAME)
		End If
		If ans = MsgBoxResult.Cancel Then
			Exit Sub
		End If
		
		If pb2id_curMDown >= 0 Then

			r1.x = pb2iminpb1im(pb2id_curMDown).Left
			r1.y = pb2iminpb1im(pb2id_curMDown).Top
			pb = pb2(pb2id_curMDown)
			With pb.Image
				r1.w = .Width
				r1.h = .Height
			End With
			r2.x = 0
			r2.y = 0
			r2.w = Wimorg
			r2.h = Himorg
			rOverlap = getrectOverlap(r2, r1, rIsectC, rIsectM)
			If rOverlap Then
				
				' ReDim takes the top index, so an 80x80 region gives bufsize 6399, which is 6400
				' elements per channel.
				bufsize = rIsectC.w * rIsectC.h - 1
				
				' The previous backup is released before the new allocation. If the allocation
				' fails, the handler returns before anything is drawn, so pb1 and its buffer stay
				' as they were.
				cbuf_pb1imroi_backup.r = Nothing
				cbuf_pb1imroi_backup.g = Nothing
				cbuf_pb1imroi_backup.b = Nothing
				cbuf_pb1imroi_backup.a = Nothing
				Try
					ReDim cbuf_pb1imroi_backup.r(bufsize)
					ReDim cbuf_pb1imroi_backup.g(bufsize)
					ReDim cbuf_pb1imroi_backup.b(bufsize)
					ReDim cbuf_pb1imroi_backup.a(bufsize)
				Catch ex As Exception
					cbuf_pb1imroi_backup.r = Nothing
					cbuf_pb1imroi_backup.g = Nothing
					cbuf_pb1imroi_backup.b = Nothing
					cbuf_pb1imroi_backup.a = Nothing
					imrModule.myMsgBox(ex.Message, vbOKOnly, APPNAME)
					Exit Sub
				End Try
				
				With pb1
					' Saves the pixels about to be covered so pb1imbeforeFixingBack can restore
					' them. The transparency colour kept for that restore is then set to pb1's
					' current one.
					imrGraphicModule.im2argbbuf(.Image, rIsectC.x, rIsectC.y, rIsectC.w, rIsectC.h, cbuf_pb1imroi_backup, alpha_pb1imroi_backup)
					alpha_pb1imroi_backup = argbTranspPb1
				End With
				
				g = System.Drawing.Graphics.FromImage(pb1.Image)
				' Both rectangles are in image pixels, so the display zoom does not affect what is
				' copied onto pb1.Image.
				g.DrawImage(pb.Image, New Rectangle(rIsectC.x, rIsectC.y, rIsectC.w, rIsectC.h), New Rectangle( _
				rIsectM.x, rIsectM.y, rIsectM.w, rIsectM.h), System.Drawing.GraphicsUnit.Pixel)
				g.Dispose()
				
				' Records where the restore must write. Both intersections have the same size, so
				' taking w and h from rIsectM matches rIsectC.
				pb1imroiPb2fix_x = rIsectC.x
				pb1imroiPb2fix_y = rIsectC.y
				pb1imroiPb2fix_w = rIsectM.w
				pb1imroiPb2fix_h = rIsectM.h

				With pb1
					' Re-reads the whole image into this window's colour buffer so that
					' cbuf(picmemid) holds the newly drawn pixels.
					imrGraphicModule.im2argbbuf(.Image, 0, 0, Wimorg, Himorg, cbuf(picmemid), argbTranspPb1)
				End With
				
				' Once its pixels are in the background, the overlay is closed, which frees its
				' slot and its stacking rank.
				pb2iCloseAndSetZorder(pb2id_curMDown)
				
				RefreshPBatTimer_picmemid = picmemid
				pb1DispMemRefreshON = True
				' Marks that a backup exists. pb1imbeforeFixingBack acts only while this flag is
				' set.
				pb1roiforPb2fixON = True
				pb1.Refresh()
			End If
		End If
		
	End Sub
	
	Private Sub DeletePb2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeletePb2ToolStripMenuItem.Click
		Dim ans As Integer
		
		If cultureCur = "ja-JP" Then
			ans = imrModule.myMsgBox("画像を消しますか。" & Chr(13) & Chr(10) & _
			"消された後、戻せません。", vbOKCancel, APPNAME)
		Else
			ans = imrModule.myMsgBox("Will you delete the image?" & Chr(13) & Chr(10) & _
			"After the deletion, no retrieve can make.", vbOKCancel, APPNAME)
		End If
		If ans = MsgBoxResult.Cancel Then
			Exit Sub
		End If
		
		' Clearing the path empties the slot's file name before pb2iCloseAndSetZorder hides the
		' overlay and disposes its image.
		If pb2id_curMDown >= 0 Then
			pb2pathname(pb2id_curMDown) = ""
			pb2iCloseAndSetZorder(pb2id_curMDown)
		End If
	End Sub
	''' <summary>
	''' Removes an overlay and keeps the ranks contiguous. Every overlay ranked above the removed
	''' one moves down by one. For example, ids 4, 2 and 7 at ranks 1 to 3 with pb2Zordernum = 4:
	''' closing id 2 moves id 7 to rank 2, clears rank 3 and leaves pb2Zordernum at 3.
	''' </summary>
	Private Sub pb2iCloseAndSetZorder(ByVal pb2id As Integer)
		Dim j, zorder_j, zorder_tmp As Integer
		
		If pb2id < 0 Then Exit Sub
		
		' The colour dialog is closed only when it belongs to this window and is editing this same
		' overlay.
		If frmTranspCol_picmemid = picmemid Then
			If frmTranspCol.pb2id = pb2id Then
				frmTranspCol.Close()
			End If
		End If
		
		pb2(pb2id).Visible = False
		' After disposal the slot has no usable image until a new one is assigned to it.
		pb2(pb2id).Image.Dispose()
		' A copy of this overlay is gone with it, so Paste then does nothing, as with no copy.
		If picmemid = picmemidCopy And pb2id = picpb2idCopy Then picmemidCopy = -1
		
		zorder_tmp = pb2ZorderfromPb2id(pb2id)
		
		For j = 1 To PB2MAX
			zorder_j = pb2ZorderfromPb2id(j)
			If zorder_tmp < zorder_j Then
				zorder_j = zorder_j - 1
				pb2ZorderfromPb2id(j) = zorder_j
				pb2Zorder2pb2id(zorder_j) = j
			End If
		Next j
		pb2ZorderfromPb2id(pb2id) = -1
		pb2Zorder2pb2id(pb2Zordernum - 1) = -1
		pb2Zordernum = pb2Zordernum - 1
		
		' Clearing the current ids stops later menu actions from targeting the closed slot.
		If pb2id = pb2id_curMDown Then
			pb2id_curMMove = -1
			pb2id_curMDown = -1
		End If
	End Sub
	Private Sub TransparentPb1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransparentPb1ToolStripMenuItem.Click
		Dim ans As Integer
		
		' A negative result from the licence check ends the action.
		ans = imrModule.imrLicenseComment(lic_term_date, imrModule.cur_date)
		If ans < 0 Then Exit Sub
		
		' Slot 0 of argbTranspPb2 stands for pb1 itself. The dialog is opened for id 0, with pb1's
		' transparency colour copied into that slot.
		argbTranspPb2(0) = argbTranspPb1
		
		showFrmTranspCol(0)
	End Sub
	Private Sub transparentPb2StripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransparentPb2ToolStripMenuItem.Click
		showFrmTranspCol(pb2id_curMDown)
	End Sub
	''' <summary>
	''' Only one of the two dialogs may be open at a time. A negative owner id means a dialog is
	''' closed. The window's picmemid is stored as the owner, and Activate runs in both branches, so
	''' an open dialog is brought forward even when the message is shown.
	''' </summary>
	Private Sub showFrmTranspCol(ByVal pb2id_cur As Integer)
		If frmTranspCol_picmemid < 0 And frmPixelGetSet_picmemid < 0 Then
			frmTranspCol_picmemid = picmemid

			frmTranspCol.pb2id = pb2id_cur
			frmTranspCol.Show()
		Else
			If cultureCur = "ja-JP" Then
				MsgBox("「色変換/透過色指定」と「画素描画」ダイアログは同時に複数表示できません。", MsgBoxStyle.OkOnly, APPNAME)
			Else
				MsgBox("""Color　Replacement"" or ""Pixel Drawing"" dialogbox can be shown only one.", MsgBoxStyle.OkOnly, APPNAME)
			End If
		End If
		frmTranspCol.Activate()
	End Sub

	''' <summary>
	''' Applies the same one-dialog rule as showFrmTranspCol, recording this window as the owner of
	''' the pixel dialog.
	''' </summary>
	Private Sub PixelGetSetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PixelGetSetToolStripMenuItem.Click
		If frmTranspCol_picmemid < 0 And frmPixelGetSet_picmemid < 0 Then
			frmPixelGetSet_picmemid = picmemid

			frmPixelGetSet.Show()
		Else
			If cultureCur = "ja-JP" Then
				MsgBox("「色変換/透過色指定」、または、「画素描画」ダイアログは同時に複数表示できません。", MsgBoxStyle.OkOnly, APPNAME)
			Else
				MsgBox("""Color　Replacement"" or ""Pixel Drawing"" dialogbox can be shown only one.", MsgBoxStyle.OkOnly, APPNAME)
			End If
		End If
		pb1.Refresh()
		frmPixelGetSet.Activate()
	End Sub

	Private Sub CancelPb2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelPb2ToolStripMenuItem.Click
	End Sub
	
	''' <summary>
	''' Every overlay above the selected one moves down a rank, and the selected one takes the top
	''' rank. For example, with ids 4, 2 and 7 at ranks 1 to 3, bringing id 4 forward gives 2, 7, 4.
	''' </summary>
	Private Sub bring2FrontToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bring2FrontToolStripMenuItem.Click
		Dim j, zoder_j, zoder_tmp As Integer
		pb2(pb2id_curMDown).BringToFront()
		
		zoder_tmp = pb2ZorderfromPb2id(pb2id_curMDown)
		For j = 1 To PB2MAX
			zoder_j = pb2ZorderfromPb2id(j)
			If zoder_tmp < zoder_j Then
				zoder_j = zoder_j - 1
				pb2ZorderfromPb2id(j) = zoder_j
				pb2Zorder2pb2id(zoder_j) = j
			End If
		Next j
		pb2ZorderfromPb2id(pb2id_curMDown) = pb2Zordernum - 1
		pb2Zorder2pb2id(pb2Zordernum - 1) = pb2id_curMDown
		
		
	End Sub
	
	Private Sub send2BackToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles send2BackToolStripMenuItem.Click
		Dim j, zoder_j, zoder_tmp As Integer
		' pb1 is sent back after the overlay so that the background control stays behind every
		' overlay.
		pb2(pb2id_curMDown).SendToBack()
		pb1.SendToBack()
		
		zoder_tmp = pb2ZorderfromPb2id(pb2id_curMDown)
		For j = 1 To PB2MAX
			zoder_j = pb2ZorderfromPb2id(j)
			' Only ranked overlays below the selected one move up. The check zoder_j > 0 skips
			' unranked slots, which hold -1. For example, sending id 7 from rank 3 back turns 4,
			' 2, 7 into 7, 4, 2.
			If zoder_j < zoder_tmp And zoder_j > 0 Then
				zoder_j = zoder_j + 1
				pb2ZorderfromPb2id(j) = zoder_j
				pb2Zorder2pb2id(zoder_j) = j
			End If
		Next j
		pb2ZorderfromPb2id(pb2id_curMDown) = 1
		pb2Zorder2pb2id(1) = pb2id_curMDown
		
		
	End Sub
	
	Private Sub pb2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pb210.Paint, pb29.Paint, pb28.Paint, pb27.Paint, pb26.Paint, pb25.Paint, pb24.Paint, pb23.Paint, pb22.Paint, pb21.Paint
		Dim i, i_n, j, j_s, j_n, k, w, h, ii As Integer
		Dim jj, iipb2, jjp1, jjp2, jjp3, jjp4, jjp3_jjp1_p1, jjp4_jjp2_p1 As Integer
		Dim pb As System.Windows.Forms.PictureBox
		Dim im As System.Drawing.Bitmap
		Dim r1, r2, rIsect, rIsectC As imrModule.imrRECTSTR
		Dim pbname As String
		Dim ipb2 As Integer
		
		pb = CType(sender, System.Windows.Forms.PictureBox)
		If pb Is Nothing Then Exit Sub
		
		Dim pbimage_w, pbimage_h, pbltwh_w, pbltwh_h As Integer
		
		pbname = pb.Name
		' The id is the text after "pb2" in the control name: "pb23" gives 3 and "pb210" gives 10.
		' An overlay with no rank (k < 0) is not painted.
		pbname = Microsoft.VisualBasic.Right(pbname, Len(pbname) - InStr(pbname, "pb2", CompareMethod.Binary) - 2)
		ipb2 = CInt(Val(pbname))
		If ipb2 < 0 Then Exit Sub
		k = pb2ZorderfromPb2id(ipb2)
		If k < 0 Then Exit Sub
		
		
		With pb
			
			pbimage_w = .Image.Width
			pbimage_h = .Image.Height
			

			im = CType(.Image, System.Drawing.Bitmap)
			With pb1
				im.SetResolution(.Image.HorizontalResolution, .Image.VerticalResolution)
			End With
			
			' Nearest-neighbour sampling keeps zoomed image pixels as solid blocks instead of
			' blending them.
			e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
			e.Graphics.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
			
			.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal

			' pb2ltwh holds the overlay's position on the panel, which is pb2inpb1, its position
			' in pb1 display coordinates, shifted by pb1Left and pb1Top.
			pbltwh_w = wim2zoom(pbimage_w)
			pbltwh_h = him2zoom(pbimage_h)
			
			pb2ltwh(ipb2).Width = pbltwh_w
			pb2ltwh(ipb2).Height = pbltwh_h
			pb2ltwh(ipb2).Left = pb2inpb1(ipb2).Left + pb1Left
			pb2ltwh(ipb2).Top = pb2inpb1(ipb2).Top + pb1Top
			setpb2ZoomIfShown(ipb2)

			r1.x = pb2inpb1(ipb2).Left
			r1.y = pb2inpb1(ipb2).Top
			r1.w = pb2ltwh(ipb2).Width
			r1.h = pb2ltwh(ipb2).Height
			' r2 is the visible part of pb1 within Panel1 in pb1 display coordinates. pb1Left is
			' negated, so a scrolled pb1 moves the window right. If the overlay lies fully outside
			' this window, nothing is painted, and r1 is cut down to its visible part.
			r2.x = -pb1Left
			r2.y = -pb1Top
			r2.w = Panel1.Width
			r2.h = Panel1.Height
			
			If getrectOverlap(r1, r2, rIsect, rIsectC) = False Then
				Exit Sub
			End If
			r1.x = r1.x + rIsect.x
			r1.y = r1.y + rIsect.y
			r1.w = rIsect.w
			r1.h = rIsect.h
			
			' The layers beneath are drawn only when the overlay's transparency colour has alpha
			' below 255. Otherwise only the overlay image itself is drawn.
			If argbTranspPb2(ipb2).a < 255 Then
				
				' Both branches do the same work. Each maps the display area back to image pixels
				' through ximfromzoom and yimfromzoom, using the last display pixel (x + w - 1) so
				' that the end is inclusive, then adds 1 for the width.
				If pb1disp_zoom >= 0 Then
					
					r2.x = 0
					r2.y = 0
					r2.w = pb1Width
					r2.h = pb1Height
					If getrectOverlap(r1, r2, rIsect, rIsectC) = True Then
						i = ximfromzoom(rIsectC.x)
						j = yimfromzoom(rIsectC.y)
						i_n = ximfromzoom(rIsectC.x + rIsectC.w - 1)
						j_n = yimfromzoom(rIsectC.y + rIsectC.h - 1)
						
						w = i_n - i + 1
						h = j_n - j + 1
						
						' The panel colour is painted first so that any area outside pb1's image
						' shows the panel background.
						Dim sb1 As New System.Drawing.SolidBrush(Panel1.BackColor)
						e.Graphics.FillRectangle(sb1, rIsect.x, rIsect.y, rIsect.w, rIsect.h)
						sb1.Dispose()

						e.Graphics.DrawImage(pb1.Image, New Rectangle( _
						rIsect.x, rIsect.y, rIsect.w, rIsect.h), New Rectangle( _
						i, j, w, h), System.Drawing.GraphicsUnit.Pixel)
						
					End If
					
					' Walks the ranks from the bottom and stops at this overlay's own rank, so
					' only the overlays beneath it are drawn, in stacking order. Their cached
					' panel positions and sizes are also refreshed along the way.
					For ii = 1 To pb2Zordernum - 1
						jj = pb2Zorder2pb2id(ii)
						If ii >= k Then Exit For
						
						iipb2 = jj
						
						pb2ltwh(iipb2).Left = pb2inpb1(jj).Left + pb1Left
						pb2ltwh(iipb2).Top = pb2inpb1(jj).Top + pb1Top
						
						pb2(jj).SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal
						pb2ltwh(iipb2).Width = wim2zoom(pb2(jj).Image.Width)
						pb2ltwh(iipb2).Height = him2zoom(pb2(jj).Image.Height)
						
						im = CType(pb2(jj).Image, System.Drawing.Bitmap)
						With pb1
							im.SetResolution(.Image.HorizontalResolution, .Image.VerticalResolution)
						End With
						
						r2.x = pb2inpb1(jj).Left
						r2.y = pb2inpb1(jj).Top
						r2.w = pb2ltwh(jj).Width
						r2.h = pb2ltwh(jj).Height
						
						If getrectOverlap(r1, r2, rIsect, rIsectC) = True Then
							
							jjp1 = ximfromzoom(rIsectC.x)
							jjp2 = yimfromzoom(rIsectC.y)
							jjp3 = ximfromzoom(rIsectC.x + rIsectC.w - 1)
							jjp4 = yimfromzoom(rIsectC.y + rIsectC.h - 1)
							
							jjp3_jjp1_p1 = jjp3 - jjp1 + 1
							jjp4_jjp2_p1 = jjp4 - jjp2 + 1
							
							e.Graphics.DrawImage(pb2(jj).Image, New Rectangle( _
							rIsect.x, rIsect.y, rIsect.w, rIsect.h), New Rectangle( _
							jjp1, jjp2, jjp3_jjp1_p1, jjp4_jjp2_p1), System.Drawing.GraphicsUnit.Pixel)
						End If
						
					Next ii
				Else
					
					r2.x = 0
					r2.y = 0
					r2.w = pb1Width
					r2.h = pb1Height
					If getrectOverlap(r1, r2, rIsect, rIsectC) = True Then
						j_s = ximfromzoom(rIsectC.x)
						j = yimfromzoom(rIsectC.y)
						i_n = ximfromzoom(rIsectC.x + rIsectC.w - 1)
						j_n = yimfromzoom(rIsectC.y + rIsectC.h - 1)
						
						w = i_n - j_s + 1
						h = j_n - j + 1
						
						Dim sb1 As New System.Drawing.SolidBrush(Panel1.BackColor)
						e.Graphics.FillRectangle(sb1, rIsect.x, rIsect.y, rIsect.w, rIsect.h)
						sb1.Dispose()
					
						e.Graphics.DrawImage(pb1.Image, New Rectangle( _
						rIsect.x, rIsect.y, rIsect.w, rIsect.h), New Rectangle( _
						j_s, j, w, h), System.Drawing.GraphicsUnit.Pixel)
					End If
					
					For ii = 1 To pb2Zordernum - 1
						jj = pb2Zorder2pb2id(ii)
						If ii >= k Then Exit For
						
						iipb2 = jj
						
						pb2ltwh(iipb2).Left = pb2inpb1(jj).Left + pb1Left
						pb2ltwh(iipb2).Top = pb2inpb1(jj).Top + pb1Top
						
						pb2(jj).SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal
						pb2ltwh(iipb2).Width = wim2zoom(pb2(jj).Image.Width)
						pb2ltwh(iipb2).Height = him2zoom(pb2(jj).Image.Height)
						
						im = CType(pb2(jj).Image, System.Drawing.Bitmap)
						With pb1
							im.SetResolution(.Image.HorizontalResolution, .Image.VerticalResolution)
						End With
						
						r2.x = pb2inpb1(jj).Left
						r2.y = pb2inpb1(jj).Top
						r2.w = pb2ltwh(jj).Width
						r2.h = pb2ltwh(jj).Height
						
						If getrectOverlap(r1, r2, rIsect, rIsectC) = True Then
							
							jjp1 = ximfromzoom(rIsectC.x)
							jjp2 = yimfromzoom(rIsectC.y)
							jjp3 = ximfromzoom(rIsectC.x + rIsectC.w - 1)
							jjp4 = yimfromzoom(rIsectC.y + rIsectC.h - 1)
							
							jjp3_jjp1_p1 = jjp3 - jjp1 + 1
							jjp4_jjp2_p1 = jjp4 - jjp2 + 1
							

							e.Graphics.DrawImage(pb2(jj).Image, New Rectangle( _
							rIsect.x, rIsect.y, rIsect.w, rIsect.h), New Rectangle( _
							jjp1, jjp2, jjp3_jjp1_p1, jjp4_jjp2_p1), System.Drawing.GraphicsUnit.Pixel)
						End If
						
					Next ii
				End If
				
			End If
		
			Dim wtmp, btmp As Integer
			' When reduced (a negative zoom), the source offset is rounded down to a multiple of
			' the reduction. For example, zoom -3 with Left 7 gives 6. wtmp holds the source x and
			' btmp the source y.
			If pb1disp_zoom < 0 Then
				btmp = -pb1disp_zoom
				wtmp = (pb2imshown(ipb2).Left \ btmp) * btmp
				btmp = (pb2imshown(ipb2).Top \ btmp) * btmp
			Else
				wtmp = pb2imshown(ipb2).Left
				btmp = pb2imshown(ipb2).Top
			End If
			
			' Draws the shown part of the overlay image (pb2imshown) stretched over the whole
			' control.
			e.Graphics.DrawImage(pb.Image, New Rectangle(0, 0, pb.Width, pb.Height), New Rectangle( _
			wtmp, btmp, pb2imshown(ipb2).Width, pb2imshown(ipb2).Height), System.Drawing.GraphicsUnit.Pixel)

			
			' Chains repaints. A paint with no cycle running starts one and refreshes pb1. When
			' the overlay being waited for paints, the overlay at the next rank k + 1 is
			' refreshed. When that rank holds no id, the cycle ends.
			If pb2_paint_init = -1 Then
				pb2_paint_init = ipb2
				pb2_paint_doing = 0
				pb1.Refresh()
			ElseIf pb2_paint_doing = ipb2 Then
				iipb2 = pb2Zorder2pb2id(k + 1)
				If iipb2 >= 0 Then
					pb2_paint_doing = iipb2
					pb2(iipb2).Refresh()
				Else
					pb2_paint_init = -1
					pb2_paint_doing = -1
				End If
				
			End If
		End With
		
	End Sub
	
	Private Sub ImCopyPb2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImCopyPb2ToolStripMenuItem.Click
		Dim pb As System.Windows.Forms.PictureBox
		Dim crs1, crs2 As System.Windows.Forms.Cursor
		
		' Both cursors are saved and restored on every exit path, including the early return for
		' an invalid selection. Valid ids run from 0 to PB2MAX.
		crs1 = frmImrMain.Cursor
		crs2 = PicshowNew(picmemid).Cursor
		frmImrMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
		PicshowNew(picmemid).Cursor = System.Windows.Forms.Cursors.WaitCursor
	
		Dim n As Integer
		n = pb2id_curMDown
		If n < 0 Or n > PB2MAX Then
			frmImrMain.Cursor = crs1
			PicshowNew(picmemid).Cursor = crs2
			Exit Sub
		End If
		pb = pb2(n)
		System.Windows.Forms.Clipboard.SetImage(pb.Image)
		' Records the source window and overlay. Closing that overlay later clears picmemidCopy.
		imrGraphicModule.picmemidCopy = picmemid
		imrGraphicModule.picpb2idCopy = n
		
		frmImrMain.Cursor = crs1
		PicshowNew(picmemid).Cursor = crs2
		
	End Sub
	''' <summary>
	''' The argument 0 turns the rectangle display off, 1 turns it on and -1 toggles it. Whenever it
	''' turns on, a rectangle with non-positive size or negative origin is reset to the whole image.
	''' </summary>
	Private Sub showdelRectDisp(ByVal onofftoggle)
		Select Case onofftoggle
			Case 0
				xywhRectDispON = False
			Case 1
				If wRect <= 0 Or hRect <= 0 Or xRect < 0 Or yRect < 0 Then
					xRect = 0
					yRect = 0
					wRect = Wimorg
					hRect = Himorg
				End If
				xywhRectDispON = True
			Case -1
				If xywhRectDispON Then
					xywhRectDispON = False
				Else
					If wRect <= 0 Or hRect <= 0 Or xRect < 0 Or yRect < 0 Then
						xRect = 0
						yRect = 0
						wRect = Wimorg
						hRect = Himorg
					End If
					xywhRectDispON = True
				End If
		End Select
		refreshPb(picmemid, 0)
	End Sub
	Private Sub TrimRectWinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrimRectWinToolStripMenuItem.Click
		Dim ans As Integer
		' A trimmed image is made only when getxywhRect succeeds. Its result code is not used.
		If getxywhRect(True, 2) = True Then
			ans = generateTrimmedImage(picmemid)
		End If
	End Sub
	Private Sub TrimRectCurToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrimRectCurToolStripMenuItem.Click
		Dim ans As Integer
		If getxywhRect(True, 3) = True Then
			ans = generateTrimmedImage(picmemid)
		End If
	End Sub
	''' <summary>
	''' Undoes the last fix. The saved pixels are written back into pb1.Image, and the same block is
	''' copied into cbuf(picmemid) at (x_tmp, y_tmp) so that the buffer matches the image. The
	''' backup is then freed, pb1's transparency colour is restored and the flag is cleared, so a
	''' second call does nothing.
	''' </summary>
	Private Sub pb1imbeforeFixingBack()
		If pb1roiforPb2fixON Then
			Dim x_tmp, y_tmp, w_tmp, h_tmp, ans As Integer
			Dim argbTransp_tmp As imrGraphicModule.BGRACOL

			
			x_tmp = pb1imroiPb2fix_x
			y_tmp = pb1imroiPb2fix_y
			w_tmp = pb1imroiPb2fix_w
			h_tmp = pb1imroiPb2fix_h
			
			With pb1
				ans = imrGraphicModule.imfromargbbuf(.Image, x_tmp, y_tmp, w_tmp, h_tmp, cbuf_pb1imroi_backup, argbTransp_tmp)
			End With
			imrDLLcallModule.imrCbuf2toCbuf1(cbuf_pb1imroi_backup, w_tmp, h_tmp, cbuf(picmemid), Wimorg, Himorg, x_tmp, y_tmp)
			cbuf_pb1imroi_backup.r = Nothing
			cbuf_pb1imroi_backup.g = Nothing
			cbuf_pb1imroi_backup.b = Nothing
			cbuf_pb1imroi_backup.a = Nothing
			
			argbTranspPb1 = alpha_pb1imroi_backup
			pb1roiforPb2fixON = False
			pb1DrawLeftClickDownON = True
			pb1.Refresh()
			
		End If
	End Sub
	
	Private Sub ContextMenuStrip2_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip2.Opening
		' The suppression flag is one-shot: it cancels just the next opening of the menu and then
		' resets.
		If CancelContextMenuStrip2ON Then
			e.Cancel = True
			CancelContextMenuStrip2ON = False
		End If
	End Sub
	
	Private Sub ToOneWinToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToOneWinToolStripMenuItem.Click
		Dim ans As Integer
		ans = generatePb1fromPb2(picmemid, pb2id_curMDown)
	End Sub
	''' <summary>
	''' Clamps a point into the image in place. For example, on a 640x480 image, x = 1000 becomes
	''' 639 and y = -5 becomes 0.
	''' </summary>
	Public Sub setwithinIm(ByRef im As System.Drawing.Image, ByRef x As Integer, ByRef y As Integer)
		Dim imw, imh As Integer
		imw = im.Width
		imh = im.Height
		
		If x < 0 Then
			x = 0
		ElseIf x > imw - 1 Then 
			x = imw - 1
		End If
		If y < 0 Then
			y = 0
		ElseIf y > imh - 1 Then 
			y = imh - 1
		End If
	End Sub
	Private Sub PasteImfromClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteImfromClipboardToolStripMenuItem.Click
		
		Dim bmp1 As System.Drawing.Bitmap
		Dim bufs As imrGraphicModule.ARGBBUF
		Dim dirname As String
		Dim ipb2, w, h, status, zoom, bufsize As Integer
		Dim g As System.Drawing.Graphics
		
		' Mono says it holds an image yet GetImage gives Nothing; the overlay id taken below then
		' stopped the window from painting.
		If Not System.Windows.Forms.Clipboard.ContainsImage() OrElse System.Windows.Forms.Clipboard.GetImage Is Nothing Then
			Exit Sub
		End If
		
		'保留枠を探す
		ipb2 = getnewpb2id()
		If ipb2 < 0 Then
			If cultureCur = "ja-JP" Then
				imrModule.myMsgBox("合成用画像枠はこれ以上増やせません。", vbOKOnly, APPNAME)
			Else
				imrModule.myMsgBox("No more new image can be pasted.", vbOKOnly, APPNAME)
			End If
			Exit Sub
		End If
		
		pb2(ipb2).ContextMenuStrip = ContextMenuStrip2
		
		
		w = System.Windows.Forms.Clipboard.GetImage.Width
		h = System.Windows.Forms.Clipboard.GetImage.Height
		' Images in any other pixel format are redrawn into a new 32bppArgb bitmap, so the overlay
		' always has an alpha channel.
		If System.Windows.Forms.Clipboard.GetImage.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppArgb Then
			bmp1 = CType(System.Windows.Forms.Clipboard.GetImage, System.Drawing.Bitmap)
		Else
			bmp1 = New System.Drawing.Bitmap(w, h, Drawing.Imaging.PixelFormat.Format32bppArgb)
			g = System.Drawing.Graphics.FromImage(bmp1)
			g.DrawImage(System.Windows.Forms.Clipboard.GetImage, 0, 0, w, h)
			g.Dispose()
		End If
		' The counter gives each paste its own file name. The name is placed in the output folder
		' when that folder exists, and in the program folder otherwise.
		ClipboardNum = ClipboardNum + 1
		
		'新規パイメム上のディレクトリ
		dirname = imrfnstrModule.fnCorrectDirNameOnly_woyen(priviria.frmImrMain.tbImOutFN.Text)
		If System.IO.Directory.Exists(dirname) Then
			pb2pathname(ipb2) = dirname & "\clipboard" & ClipboardNum & ".bmp"
		Else
			pb2pathname(ipb2) = DirProgram & "\clipboard" & ClipboardNum & ".bmp"
		End If
		
		With pb1.Image
			bmp1.SetResolution(.HorizontalResolution, .VerticalResolution)
		End With
		
		With PicshowNew(picmemid).pb2(ipb2)
			.Image = bmp1
			' AutoSize sizes the control to the image, and switching back to Normal stops it from
			' resizing again.
			.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
			.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Normal
		End With
		
		With PicshowNew(picmemid)
			.pb2ltwh(ipb2).Width = pb2(ipb2).Image.Width
			.pb2ltwh(ipb2).Height = pb2(ipb2).Image.Height
		End With
		
		
		' The channel buffer is only needed for the call below, which also receives the overlay's
		' transparency colour in argbTranspPb2(ipb2). The buffer is dropped right after.
		bufsize = w * h - 1
		Try
			ReDim bufs.r(bufsize)
			ReDim bufs.g(bufsize)
			ReDim bufs.b(bufsize)
			ReDim bufs.a(bufsize)
		Catch ex As Exception
			bufs.r = Nothing
			bufs.g = Nothing
			bufs.b = Nothing
			bufs.a = Nothing
			imrModule.myMsgBox(ex.Message, vbOKOnly, APPNAME)
			Exit Sub
			
		End Try
		
		
		With bmp1
			status = imrGraphicModule.im2argbbuf(bmp1, 0, 0, w, h, bufs, argbTranspPb2(ipb2))
		End With
		
		
		bufs.r = Nothing
		bufs.g = Nothing
		bufs.b = Nothing
		bufs.a = Nothing
		
		
		' Each paste is placed 8 zoomed pixels right and 4 down from the previous one, wrapping at
		' 40. At zoom 1, Left runs 8, 16, 24, 32, 0 and Top runs 4, 8 and so on up to 36, then 0.
		' A position past pb1's right or bottom edge is pulled back onto the last image pixel by
		' converting to image coordinates and back.
		If pb1disp_zoom > 0 Then
			zoom = pb1disp_zoom
		Else
			zoom = 1
		End If
		pb2startLeft = (pb2startLeft + 8 * zoom) Mod (40 * zoom)
		pb2startTop = (pb2startTop + 4 * zoom) Mod (40 * zoom)
		If pb2startTop > 40 * zoom Then
			pb2startLeft = 0
			pb2startTop = 0
		End If
		If pb2startLeft > pb1Width - zoom Then
			pb2startLeft = xim2zoom(ximfromzoom(pb1Width - zoom))
		End If
		If pb2startTop > pb1Height - zoom Then
			pb2startTop = xim2zoom(ximfromzoom(pb1Height - zoom))
		End If
		
		
		With PicshowNew(picmemid)
			
			.pb2ltwh(ipb2).Left = pb2startLeft
			.pb2ltwh(ipb2).Top = pb2startTop
			.pb2(ipb2).Visible = True
			.pb2(ipb2).BringToFront()
			' Derives the overlay's pb1 display position and image position from its panel
			' position, then makes it the current overlay in place of pb1.
			.pb2inpb1(ipb2).Left = pb2ltwh(ipb2).Left - pb1Left
			.pb2iminpb1im(ipb2).Left = ximfromzoom(pb2inpb1(ipb2).Left)
			.pb2inpb1(ipb2).Top = pb2ltwh(ipb2).Top - pb1Top
			.pb2iminpb1im(ipb2).Top = yimfromzoom(pb2inpb1(ipb2).Top)
			.pb1_isActive = False
			.pb2id_curMMove = ipb2
			.pb2id_curMDown = ipb2
		End With
		
	End Sub
	Private Sub TrimmedImageToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrimmedImageToolStripMenuItem.Click
		Dim ans As Integer
		If getxywhRect(True, 2) = True Then
			ans = generateTrimmedImage(picmemid)
		End If
		' The rectangle display is hidden whether or not trimming ran.
		showdelRectDisp(0)
	End Sub
End Class
