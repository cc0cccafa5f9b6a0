''' <summary>
''' Asks the quality before the viewer saves a GIF or JPEG (save_gif/save_jpeg). The viewer calls
''' frmSet, then ShowDialog, and saves only when ImQualityBeSet is True.
''' </summary>
Public Class frmImQuality

    ''' <summary>
    ''' "GIF" or "JPG", as given to frmSet.
    ''' </summary>
    Private fmtCur As String = ""

    ''' <summary>
    ''' GIF: 0 to 5 from Gif_quality (0 is the plain GDI+ encoder). JPG: 1 to 100 from Jpeg_quality.
    ''' ImQualityBeSet is cleared here, so only OK can make it True again.
    ''' </summary>
    Public Sub frmSet(ByVal fmt As String)
        fmtCur = UCase(fmt)
        ImQualityBeSet = False
        ' The range is widened before Value is set, because NumericUpDown rejects a Value outside
        ' Minimum..Maximum (the same order as frmImrMain's nudImQuality).
        nudImQuality.Minimum = -10000
        nudImQuality.Maximum = 1000
        Select Case fmtCur
            Case "GIF"
                If cultureCur = "ja-JP" Then
                    Me.Text = "GIF保存"
                    lblImQuality.Text = "GIFタイプ" & vbCrLf & "(0～5) "
                Else
                    Me.Text = "Save GIF"
                    lblImQuality.Text = "GIF Type" & vbCrLf & "(0 to 5) "
                End If
                If (Gif_quality < 0) Then
                    Gif_quality = 0
                ElseIf (Gif_quality > 5) Then
                    Gif_quality = 5
                End If
                nudImQuality.Value = Gif_quality
                nudImQuality.Minimum = 0
                nudImQuality.Maximum = 5
            Case Else  ' "JPG"
                If cultureCur = "ja-JP" Then
                    Me.Text = "JPEG保存"
                    lblImQuality.Text = "JPEG画質" & vbCrLf & "(1～100) "
                Else
                    Me.Text = "Save JPEG"
                    lblImQuality.Text = "JPG Quality" & vbCrLf & "(1 to 100) "
                End If
                If (Jpeg_quality < 1) Then
                    Jpeg_quality = 1
                ElseIf (Jpeg_quality > 100) Then
                    Jpeg_quality = 100
                End If
                nudImQuality.Value = Jpeg_quality
                nudImQuality.Minimum = 1
                nudImQuality.Maximum = 100
        End Select
        If cultureCur = "ja-JP" Then
            btnCancel.Text = "キャンセル(&C)"
        Else
            btnCancel.Text = "Cancel(&C)"
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If fmtCur = "GIF" Then
            Gif_quality = nudImQuality.Value
        Else
            Jpeg_quality = nudImQuality.Value
        End If
        ImQualityBeSet = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel, the title bar's close box and Esc all end here without OK, and leave no quality set.
    ''' </summary>
    Private Sub frmImQuality_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
            ImQualityBeSet = False
        End If
    End Sub

End Class
