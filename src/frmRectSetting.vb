' Dialog for entering the x, y, width and height of a rectangle on one picture window,
' PicshowNew(picmemid), whose pixel colours come from cbuf(picmemid). Load copies the window's
' current rectangle into four text boxes. Each user edit then clamps the values, writes them to
' the window, redraws it, and shows the colours and coordinates of the two corner pixels. OK
' re-checks the typed values against the original image size and closes only when nothing needed
' correcting; Cancel closes with the result marked not fixed. Closing clears the shared picture
' index and the window's display and mouse flags.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.DateTime

Public Class frmRectSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into PicshowNew and cbuf for the picture being edited; it must be set before the form
    ''' loads, because Load reads it at once.
    ''' </summary>
    Public picmemid As Integer
    ''' <summary>
    ''' While True, the shared TextChanged handler returns at once, so filling the four boxes one by
    ''' one from code does not re-clamp and write back a rectangle built from a mix of new and old
    ''' box values.
    ''' </summary>
    Public setValuesOfRectSettingOFF As Boolean ''' set true when setting values by codes

    Private Sub frmRectSetting_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    End Sub

    ''' <summary>
    ''' Fills the form from the window's current rectangle and keeps the picture window on top while
    ''' the dialog is open.
    ''' </summary>
    Private Sub frmRectSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, i1, j1, green, wim, m, red As Integer
        Dim imx, imy As Integer
        Dim nbytes, blue As Integer
        Dim w, h As Integer
        Dim str1, picname As String
        With PicshowNew(picmemid)
            .TopMost = True
            rbUpperLeft.Checked = False
            rbLowerRight.Checked = False
            .xywhRectFixedOK = False
            i1 = .xRect
            j1 = .yRect
            w = .wRect
            h = .hRect
            ' The lower-right corner is inclusive: x=10, w=20 gives imx=29.
            imx = .xRect + .wRect - 1

            imy = .yRect + .hRect - 1

            ' Without the flag, setting TextBox1 alone would run setValuesofRectSetting while the
            ' other boxes are still empty; Val gives 0 for them, so the width and height would be
            ' forced to 1.
            setValuesOfRectSettingOFF = True
            Me.TextBox1.Text = .xRect
            Me.TextBox2.Text = .yRect
            Me.TextBox3.Text = .wRect
            Me.TextBox4.Text = .hRect
            setValuesOfRectSettingOFF = False
            If (cultureCur = "ja-JP") Then
                Me.rbUpperLeft.Text = "左上座標(" & CStr(i1) & "," & CStr(j1) & ")"
                Me.rbLowerRight.Text = "右下座標(" & CStr(imx) & "," & CStr(imy) & ")"
            Else
                Me.rbUpperLeft.Text = "Upper Left(" & CStr(i1) & "," & CStr(j1) & ")"
                Me.rbLowerRight.Text = "Lower Right(" & CStr(imx) & "," & CStr(imy) & ")"
            End If
            ' The rectangle is written back as it was read at the start, before its display is
            ' turned on.
            .xRect = i1
            .yRect = j1
            .wRect = w
            .hRect = h
            .xywhRectDispON = True

            wim = PicshowNew(picmemid).Wimorg
            ' The cbuf channels are flat arrays in row-major order with stride Wimorg: pixel
            ' (10,5) in a 640-wide image is at 5*640+10=3210.
            m = j1 * wim + i1
            With cbuf(picmemid)
                red = .r(m) : green = .g(m) : blue = .b(m)
            End With
            Me.lblCol1.BackColor = Drawing.Color.FromArgb(255, red, green, blue)

            m = imy * wim + imx
            With cbuf(picmemid)
                red = .r(m) : green = .g(m) : blue = .b(m)
            End With
            Me.lblCol2.BackColor = Drawing.Color.FromArgb(255, red, green, blue)

            picname = .picname
            nbytes = System.Text.Encoding.GetEncoding(932).GetByteCount(picname)
            str1 = picname
            If (nbytes <= 42) Then
            Else
                For i = 20 To 38
                    str1 = VB.Left(picname, i)
                    nbytes = System.Text.Encoding.GetEncoding(932).GetByteCount(str1)
                    If (nbytes > 38) Then
                        Exit For
                    End If
                Next
                str1 = str1 + "..."
            End If
            ' Records in the shared variable which picture has this dialog open; FormClosed resets
            ' it to -1.
            frmRectSetting_picmemid = picmemid
            ' Redraws the picture so the rectangle shows now that xywhRectDispON is on.
            .pb1.Refresh()
        End With
    End Sub

    Private Sub frmRectSetting_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any exception while clearing the window's flags is swallowed, so closing always
        ' finishes.
        Try
            frmRectSetting_picmemid = -1
            PicshowNew(picmemid).rectMouseChangeON = False
            PicshowNew(picmemid).xywhRectDispON = False
            PicshowNew(picmemid).TopMost = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmRectSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' OK: on success, marks the rectangle as fixed for the window and closes. Otherwise the form
    ''' stays open showing the corrected values, so a second press accepts them.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If (trimmedImProc() = True) Then
            PicshowNew(picmemid).xywhRectFixedOK = True
            Me.Close()
        Else
            PicshowNew(picmemid).xywhRectFixedOK = False
        End If
    End Sub

    ''' <summary>
    ''' Cancel: leaves the rectangle values as they are but marks them not fixed.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        PicshowNew(picmemid).xywhRectFixedOK = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Re-reads the four boxes into the window, clamps them to Wimorg by Himorg, and returns False
    ''' if any value had to change. Example: with Wimorg=640, x=600 and w=100 give w=40, while x=700
    ''' gives x=639 and w=1.
    ''' </summary>
    Private Function trimmedImProc() As Boolean
        Dim ret As Boolean = True
        With PicshowNew(picmemid)
            .xRect = CInt(Val(Me.TextBox1.Text))
            .yRect = CInt(Val(Me.TextBox2.Text))
            .wRect = CInt(Val(Me.TextBox3.Text))
            .hRect = CInt(Val(Me.TextBox4.Text))
            If (.xRect < 0) Then
                .xRect = 0
                ret = False
            End If
            ' Width and height are held to at least 1, as setValuesofRectSetting does.
            If (.wRect < 1) Then
                .wRect = 1
                ret = False
            End If
            ' When x+1 exceeds Wimorg, x itself lies past the right edge, so it moves to the last
            ' column and the width is cut to 1; otherwise only the width is trimmed.
            If (.xRect + 1 > .Wimorg) Then
                .xRect = .Wimorg - 1
                .wRect = 1
                ret = False
            ElseIf (.xRect + .wRect > .Wimorg) Then
                .wRect = .Wimorg - .xRect
                ret = False
            End If
            If (.yRect < 0) Then
                .yRect = 0
                ret = False
            End If
            If (.hRect < 1) Then
                .hRect = 1
                ret = False
            End If
            If (.yRect + 1 > .Himorg) Then
                .yRect = .Himorg - 1
                .hRect = 1
                ret = False
            ElseIf (.yRect + .hRect > .Himorg) Then
                .hRect = .Himorg - .yRect
                ret = False
            End If
        End With
        ' The corrected values go back to the boxes with the handler muted, then a message in the
        ' current culture's language tells the user.
        If (ret = False) Then
            With PicshowNew(picmemid)
                setValuesOfRectSettingOFF = True
                Me.TextBox1.Text = .xRect
                Me.TextBox2.Text = .yRect
                Me.TextBox3.Text = .wRect
                Me.TextBox4.Text = .hRect
                setValuesOfRectSettingOFF = False
            End With

            Dim msg As String
            Dim myStyle As MsgBoxStyle
            If (cultureCur = "ja-JP") Then
                msg = "矩形の設定が画像内に入りません。" & vbCrLf & _
                      "画像内に入るように設定が変更されました。" & vbCrLf & _
                      "必要なら変更してください。"
                myStyle = MsgBoxStyle.OkOnly
                myMsgBox(msg, myStyle, APPNAME)
            Else
                msg = "The set rectangular region was not in the image area." & vbCrLf & _
                      "The values are modified so that the region is within the image area. Please change them if necessary."
                myStyle = MsgBoxStyle.OkOnly
                myMsgBox(msg, myStyle, APPNAME)
            End If
        End If
        trimmedImProc = ret
    End Function

    ''' <summary>
    ''' Checking either corner button turns on mouse changing of the rectangle. Unchecking does not
    ''' turn it off here, and the display flag is set either way.
    ''' </summary>
    Private Sub rbUpperLeft_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUpperLeft.CheckedChanged
        If (Me.rbUpperLeft.Checked = True) Then
            PicshowNew(picmemid).rectMouseChangeON = True
        End If
        PicshowNew(picmemid).xywhRectDispON = True
    End Sub

    ''' <summary>
    ''' Same behaviour as the upper-left handler, for the lower-right button.
    ''' </summary>
    Private Sub rbLowerRight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLowerRight.CheckedChanged
        If (Me.rbLowerRight.Checked = True) Then
            PicshowNew(picmemid).rectMouseChangeON = True
        End If
        PicshowNew(picmemid).xywhRectDispON = True
    End Sub

    ''' <summary>
    ''' Runs on each edit in any of the four boxes, unless the boxes are being set from code.
    ''' </summary>
    Private Sub TextBox1234_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged, TextBox2.TextChanged, TextBox3.TextChanged, TextBox4.TextChanged
        If (setValuesOfRectSettingOFF = True) Then
            Return
        End If
        setValuesofRectSetting()
        PicshowNew(picmemid).xywhRectDispON = True
    End Sub

    ''' <summary>
    ''' Parses the boxes, clamps them into the image, pushes the result to the window and refreshes
    ''' it, then updates the corner colour swatches and labels. The clamped values are not written
    ''' back to the boxes, so out-of-range text stays until OK runs trimmedImProc.
    ''' </summary>
    Private Sub setValuesofRectSetting()
        Dim n, m, i, j, imx, imy As Integer
        Dim c, him, wim As Integer
        i = CInt(Val(Me.TextBox1.Text))
        j = CInt(Val(Me.TextBox2.Text))
        m = CInt(Val(Me.TextBox3.Text))
        n = CInt(Val(Me.TextBox4.Text))
        ' wim is the image width and him is the height, used as the clamp limits below.
        wim = PicshowNew(picmemid).pb1.Image.Width
        him = PicshowNew(picmemid).pb1.Image.Height

        ' x is clamped first because the width limit depends on it: with wim=640, x=700 becomes
        ' 639 and any width becomes 1.
        If (i < 0) Then
            i = 0
        ElseIf (i > wim - 1) Then
            i = wim - 1
        End If
        If (m < 1) Then
            m = 1
        ElseIf (m > wim - i) Then
            m = wim - i
        End If
        If (j < 0) Then
            j = 0
        ElseIf (j > him - 1) Then
            j = him - 1
        End If
        If (n < 1) Then
            n = 1
        ElseIf (n > him - j) Then
            n = him - j
        End If

        imx = i + m - 1
        imy = j + n - 1

        Dim green, blue, red As Integer
        With PicshowNew(picmemid)
            .xRect = i
            .yRect = j
            .wRect = m
            .hRect = n
            .Refresh()
            ' Pixel offsets use Wimorg as the row stride, not the displayed image width used for
            ' clamping above.
            c = j * .Wimorg + i
        End With

        With cbuf(picmemid)
            red = .r(c) : green = .g(c) : blue = .b(c)
        End With
        Me.lblCol1.BackColor = Drawing.Color.FromArgb(255, red, green, blue)

        c = imy * PicshowNew(picmemid).Wimorg + imx
        With cbuf(picmemid)
            red = .r(c) : green = .g(c) : blue = .b(c)
        End With
        Me.lblCol2.BackColor = Drawing.Color.FromArgb(255, red, green, blue)

        If (cultureCur = "ja-JP") Then
            Me.rbUpperLeft.Text = "左上座標(" & CStr(i) & "," & CStr(j) & ")"
            Me.rbLowerRight.Text = "右下座標(" & CStr(imx) & "," & CStr(imy) & ")"
        Else
            Me.rbUpperLeft.Text = "Upper Left(" & CStr(i) & "," & CStr(j) & ")"
            Me.rbLowerRight.Text = "Lower Right(" & CStr(imx) & "," & CStr(imy) & ")"
        End If

    End Sub

End Class
