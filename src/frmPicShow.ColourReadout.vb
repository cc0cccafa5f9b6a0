' Shows the colour of the image pixel under the mouse on labels in frmImrMain and frmTranspCol,
' and lets a chosen pixel become frmTranspCol's target colour.
' showColatMouseforTragetColinPb1Coord maps a point in pb1 coordinates onto the picture box
' selected by frmTranspCol.pb2id. It then converts that point through the zoom to image
' coordinates, reads the pixel and hands the result to showColatMouseforTragetCol. Each readout
' uses the same "(x,y)->(A,R,G,B)" text, while each swatch is painted fully opaque.
Option Explicit On
Partial Public Class frmPicShow
    Inherits System.Windows.Forms.Form


    Public Structure PB2LEFTTOP
        Public Left As Integer
        Public Top As Integer
    End Structure
    Private Sub showColatMouseforImrMain(ByVal xim As Integer, ByVal yim As Integer, ByVal col As System.Drawing.Color)

        With col
            ' Alpha is forced to 255 so the swatch shows the RGB even for a transparent pixel,
            ' while the text below still reports the real alpha.
            frmImrMain.lblpixcolcol.BackColor = System.Drawing.Color.FromArgb(255, .R, .G, .B)
            ' Coordinates are padded to 4 characters and channels to 3 with "0", so the readout
            ' keeps a steady width as the mouse moves.
            frmImrMain.lblpixcoordcol.Text = "(" & Formatnchar(4, xim, "0") & "," & Formatnchar(4, yim, "0") & ")->(" & Formatnchar(3, .A, "0") & "," & Formatnchar(3, .R, "0") & "," & Formatnchar(3, .G, "0") & "," & Formatnchar(3, .B, "0") & ")"
            frmImrMain.lblpixcoordcol.Refresh()
        End With
    End Sub
    Private Sub showColatMouseforTragetCol(ByVal xim As Integer, ByVal yim As Integer, ByVal col As System.Drawing.Color)

        ' The readout is skipped while frmTranspCol_picmemid is negative.
        If frmTranspCol_picmemid < 0 Then Exit Sub
        If frmTranspCol Is Nothing Then Exit Sub
        ' The update goes ahead only if the target-colour mode is checked or frmTranspCol is tied
        ' to this form's picmemid.
        If Not (frmTranspCol.rbTargetCol.Checked Or frmTranspCol_picmemid = picmemid) Then Exit Sub
        With col
            frmTranspCol.lblColMouse.BackColor = Color.FromArgb(255, .R, .G, .B)
            frmTranspCol.lblCoordAndColor.Text = "(" & Formatnchar(4, xim, "0") & "," & Formatnchar(4, yim, "0") & ")->(" & Formatnchar(3, .A, "0") & "," & Formatnchar(3, .R, "0") & "," & Formatnchar(3, .G, "0") & "," & Formatnchar(3, .B, "0") & ")"
        End With
    End Sub
    Private Sub showColatMouseforTragetColinPb1Coord(ByVal xpb1 As Integer, ByVal ypb1 As Integer)
        Dim colarbg As Color
        Dim ptr As Integer
        ptr = frmTranspCol.pb2id
        Dim xpb2 As Integer
        Dim ypb2 As Integer
        ' Box 0 shares pb1's coordinates, so no offset applies.
        If ptr = 0 Then
            xpb2 = xpb1
            ypb2 = ypb1
        Else
            With pb2ltwh(ptr)
                ' Example: with pb2ltwh(ptr).Left = 100, pb1Left = 20 and xpb1 = 150, xpb2 = 70. A
                ' point outside the box's width or height returns without updating.
                xpb2 = xpb1 - .Left + pb1Left
                ypb2 = ypb1 - .Top + pb1Top
                If xpb2 < 0 Then Exit Sub
                If xpb2 > .Width - 1 Then Exit Sub
                If ypb2 < 0 Then Exit Sub
                If ypb2 > .Height - 1 Then Exit Sub
            End With
        End If
        Dim xim As Integer
        Dim yim As Integer
        xim = ximfromzoom(xpb2)
        yim = yimfromzoom(ypb2)
        With pb2(ptr)
            ' The pixel comes from the selected box's image, not from pb1.
            colarbg = priviria.imrGraphicModule.imrGetPixel(.Image, xim, yim)
        End With
        showColatMouseforTragetCol(xim, yim, colarbg)

    End Sub

    ''' <summary>
    ''' The colour is stored only in target-colour mode. After that, the radio button for the last
    ''' mode in transpColCaseLast is re-checked: both Rect2UL and Rect2LR map to click-twice, and
    ''' any other value maps to move-picture-box.
    ''' </summary>
    Private Sub SetColforTragetCol(ByVal xim As Integer, ByVal yim As Integer, ByVal col As System.Drawing.Color)
        If frmTranspCol Is Nothing Then Exit Sub
        With frmTranspCol
            If .rbTargetCol.Checked Then
                .settargetcol(col.A, col.R, col.G, col.B)
                Select Case .transpColCaseLast
                    Case priviria.imrModule.TRACOL.Col2col
                        .rbCol2col.Checked = True
                    Case priviria.imrModule.TRACOL.FillatClick
                        .rbFillatClick.Checked = True
                    Case priviria.imrModule.TRACOL.FillOriginalCol
                        .rbFillOriginalCol.Checked = True
                    Case priviria.imrModule.TRACOL.SetPixelwTargetCol
                        .rbSetPixelwTargetCol.Checked = True
                    Case priviria.imrModule.TRACOL.Rect2UL, priviria.imrModule.TRACOL.Rect2LR
                        .rbClickTwice.Checked = True
                    Case Else
                        .rbMovePicBox.Checked = True
                End Select
            End If

        End With

    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub
    Public Structure LTWH
        Public Left As Integer
        Public Top As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure


End Class
