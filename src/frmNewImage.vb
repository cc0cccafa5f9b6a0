' Collects a name, size, resolution and ARGB fill color, then builds a new image in a free picture
' slot. Loading proposes a numbered file name and advances the shared NewImageNum counter, while
' the color controls keep the lblCol swatch in step. OK clamps the inputs and calls showNewImage,
' which reserves a slot, fills its cbuf channels with the color, renders them into a 32bpp ARGB
' bitmap, and marks the slot loaded or resets it on failure.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Public Class frmNewImage

    Private Sub tbNamenewim_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbNamenewim.TextChanged

    End Sub

    ''' <summary>
    ''' Alpha is left out, so the swatch is always opaque, while nudAlpha affects only the built
    ''' image.
    ''' </summary>
    Private Sub nudBackColor_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudRed.ValueChanged, nudGreen.ValueChanged, nudBlue.ValueChanged
        lblCol.BackColor = Color.FromArgb(255, CInt(nudRed.Value), CInt(nudGreen.Value), CInt(nudBlue.Value))
    End Sub

    Private Sub frmNewImage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The counter advances on every load, even when the dialog is cancelled, so numbers can be
        ' skipped.
        tbNamenewim.Text = "NameOfNewImage" & NewImageNum.ToString & ".bmp"
        NewImageNum += 1
        lblCol.BackColor = Color.FromArgb(255, CInt(nudRed.Value), CInt(nudGreen.Value), CInt(nudBlue.Value))
    End Sub

    Private Sub btnbackcolor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbackcolor.Click
        If ColorDialog1.ShowDialog() = DialogResult.OK Then
            nudRed.Value = CInt(ColorDialog1.Color.R)
            nudGreen.Value = CInt(ColorDialog1.Color.G)
            nudBlue.Value = CInt(ColorDialog1.Color.B)
            lblCol.BackColor = Color.FromArgb(255, CInt(nudRed.Value), CInt(nudGreen.Value), CInt(nudBlue.Value))
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim w As Double
        Dim h As Double
        Dim d As Single
        Dim ret As Integer

        ' Val returns a Double, which is held to 1..16383 before it becomes an Integer, so a huge
        ' size cannot overflow; only the low bound is written back to the box.
        w = Val(tbWnewim.Text)
        If (w < 1) Then
            w = 1
            tbWnewim.Text = "1"
        ElseIf (16383 < w) Then
            w = 16383
        End If
        h = Val(tbHnewim.Text)
        If (h < 1) Then
            h = 1
            tbHnewim.Text = "1"
        ElseIf (16383 < h) Then
            h = 16383
        End If
        ' Resolution has no upper bound, and text that Val reads as 0 becomes 1.
        d = Val(tbDpi.Text)
        If (d <= 1.0) Then
            d = 1
            tbDpi.Text = "1.0"
        End If

        ' The Doubles w and h become Integers with banker's rounding, so 640.5 gives 640 and 641.5
        ' gives 642.
        ret = showNewImage(w, h, d, CInt(nudRed.Value), CInt(nudGreen.Value), CInt(nudBlue.Value), CInt(nudAlpha.Value))

        Me.Close()
    End Sub

    Private Function showNewImage(ByVal w As Integer, ByVal h As Integer, ByVal dpi As Single, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer, ByVal a As Integer) As Integer
        Dim newtitle As String
        Dim NewBitmap As Bitmap
        Dim pmid As Integer
        Dim retval As Integer
        Dim ws As Integer
        Dim i As Integer

        pmid = picnum2picmemid_get(Picnumnext)
        If (pmid < 0) Then
            Return -66
        End If

        ' The file goes in the folder of the main form's output name when that folder exists,
        ' otherwise in DirProgram.
        newtitle = fnPathOnly(frmImrMain.tbImOutFN.Text)
        If (Directory.Exists(newtitle) = False) Then
            newtitle = DirProgram
        End If
        newtitle = newtitle & "\" & tbNamenewim.Text

        retval = picshowNewandRGB(newtitle, w, h, PicSt.outputimage)
        ' On a negative result, the slot's mapping is reset to -1 and its loaded flag to -2, the
        ' same reset used when rendering fails below.
        If (retval < 0) Then
            Picmemid2Picnum(pmid) = -1
            PicshowNewLoaded(pmid) = -2
            Return retval
        End If

        NewBitmap = New Bitmap(w, h, PixelFormat.Format32bppArgb)
        NewBitmap.SetResolution(dpi, dpi)
        PicshowNew(pmid).pb1.Image = NewBitmap
        ' The channel arrays need at least w*h entries. At the 16383 limit that is 268,402,689,
        ' which still fits in an Integer.
        For i = 0 To w * h - 1
            cbuf(pmid).a(i) = a
            cbuf(pmid).r(i) = r
            cbuf(pmid).g(i) = g
            cbuf(pmid).b(i) = b
        Next i
        With PicshowNew(pmid)
            ws = imfromargbbuf(.pb1.Image, 0, 0, w, h, cbuf(pmid), .argbTranspPb1)
        End With
        ' A rendering failure also closes and discards the slot's PicshowNew object before the
        ' reset.
        If (ws < 0) Then
            PicshowNew(pmid).TerminatePicshowNew()
            PicshowNew(pmid).Close()
            PicshowNew(pmid) = Nothing
            Picmemid2Picnum(pmid) = -1
            PicshowNewLoaded(pmid) = -2
            Return ws
        End If
        PicshowNew(pmid).pb1.Visible = True
        PicshowNew(pmid).Visible = True
        PicshowNew(pmid).picstate = 1
        PicshowNewLoaded(pmid) = 1

        Return pmid
    End Function

    Private Sub tbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCancel.Click
        Me.Close()
    End Sub

    Private Sub lblDip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDip.Click

    End Sub
End Class
