''' <summary>
''' Pixel values around the mouse point of one viewer, PicshowNew(picmemid). The viewer keeps it in
''' PixvalNew(picmemid), feeds it through PixVal and writes lblFrame and tsslPixValComment itself.
''' </summary>
Public Class frmPixVal

    ''' <summary>
    ''' The viewer slot this window belongs to. The viewer sets it before Show.
    ''' </summary>
    Public picmemid As Integer = -1
    ''' <summary>
    ''' Last point shown, in image pixels; -1 while none. PixVal(-1, -1) shows it again.
    ''' </summary>
    Private ximLast As Integer = -1
    Private yimLast As Integer = -1
    ''' <summary>
    ''' Values are shown for the point and PIXVALHALF pixels on each side: a 5 x 5 grid.
    ''' </summary>
    Private Const PIXVALHALF As Integer = 2

    Private Sub frmPixVal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim picnum As Integer
        If picmemid < 0 OrElse PicshowNew(picmemid) Is Nothing Then Exit Sub
        ' The viewer updates this window only while PixvalnewON is True; a new window always starts
        ' by following the mouse.
        With PicshowNew(picmemid)
            .PixvalnewON = True
            .pixvalshownpicSTOP = False
            picnum = .picnum
            .getxywhdispForPixVal()
        End With
        If cultureCur = "ja-JP" Then
            Me.Text = "画像" & Format(picnum + 1, "00") & ": 画素値"
            tsslPixValComment.Text = "座標変更表示中：左クリックで固定"
        Else
            Me.Text = "IM" & Format(picnum + 1, "00") & ": Pixel Values"
            tsslPixValComment.Text = "Coordinates vary: Left Click to Fix"
        End If
    End Sub

    Private Sub frmPixVal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        If picmemid < 0 Then Exit Sub
        If PicshowNew(picmemid) IsNot Nothing Then
            PicshowNew(picmemid).PixvalnewON = False
        End If
        If PixvalNew(picmemid) Is Me Then
            PixvalNew(picmemid) = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Called by the viewer just before it closes this window. Only this window's state is
    ''' released; the viewer is left alone.
    ''' </summary>
    Public Sub TerminatePixValNew()
        ximLast = -1
        yimLast = -1
        tbPixVal.Text = ""
        If picmemid >= 0 AndAlso PicshowNew(picmemid) IsNot Nothing Then
            PicshowNew(picmemid).PixvalnewON = False
        End If
    End Sub

    ''' <summary>
    ''' x and y are zoomed display coordinates in the whole image of the viewer (e.X - pb1Left).
    ''' (-1, -1) shows the last point again, or nothing when there is none yet.
    ''' </summary>
    Public Sub PixVal(ByVal x As Integer, ByVal y As Integer)
        If picmemid < 0 OrElse PicshowNew(picmemid) Is Nothing Then Exit Sub
        If x = -1 And y = -1 Then
            If ximLast < 0 Then Exit Sub
        Else
            ximLast = PicshowNew(picmemid).ximfromzoom(x)
            yimLast = PicshowNew(picmemid).yimfromzoom(y)
        End If
        If cultureCur = "ja-JP" Then
            lblPos.Text = "座標 x,y = " & CStr(ximLast) & "," & CStr(yimLast)
        Else
            lblPos.Text = "Point x,y = " & CStr(ximLast) & "," & CStr(yimLast)
        End If

        Dim w As Integer = PicshowNew(picmemid).Wimorg
        Dim h As Integer = PicshowNew(picmemid).Himorg
        With cbuf(picmemid)
            If .r Is Nothing Or .g Is Nothing Or .b Is Nothing Or .a Is Nothing Then
                tbPixVal.Text = ""
                Exit Sub
            End If
            tbPixVal.Text = pixValGrid("R", .r, "G", .g, w, h) & vbCrLf & _
                            pixValGrid("B", .b, "A", .a, w, h)
        End With
    End Sub

    ''' <summary>
    ''' Two planes side by side: a header of x columns, then one line per y row. Pixels outside the
    ''' image show "-".
    ''' </summary>
    Private Function pixValGrid(ByVal name1 As String, ByVal p1() As Byte, ByVal name2 As String, ByVal p2() As Byte, _
                                ByVal w As Integer, ByVal h As Integer) As String
        Dim i, yy As Integer
        Dim head As String = ""
        For i = -PIXVALHALF To PIXVALHALF
            head = head & CStr(ximLast + i).PadLeft(5)
        Next
        Dim s As String = name1.PadRight(6) & head & " | " & name2.PadRight(6) & head & vbCrLf
        For yy = yimLast - PIXVALHALF To yimLast + PIXVALHALF
            s = s & CStr(yy).PadLeft(5) & " " & pixValRow(p1, yy, w, h) & " | " & _
                    CStr(yy).PadLeft(5) & " " & pixValRow(p2, yy, w, h) & vbCrLf
        Next
        Return s
    End Function

    Private Function pixValRow(ByVal p() As Byte, ByVal yy As Integer, ByVal w As Integer, ByVal h As Integer) As String
        Dim xx As Integer
        Dim s As String = ""
        For xx = ximLast - PIXVALHALF To ximLast + PIXVALHALF
            ' cbuf planes are row-major: index y * Wimorg + x.
            If xx >= 0 And xx < w And yy >= 0 And yy < h And yy * w + xx < p.Length Then
                s = s & CStr(p(yy * w + xx)).PadLeft(5)
            Else
                s = s & "-".PadLeft(5)
            End If
        Next
        Return s
    End Function

End Class
