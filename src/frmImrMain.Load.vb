' Runs the main form's one-time startup: it reads marker files and the OS platform into global
' flags, sets the version and screen size, and runs imrinit, closing the form if that fails. It
' then fills a default input file name and, when lic_term_date is before cur_date, disables
' several menu items. An OnLoad override keeps Load from running more than once.
Imports System.IO

Partial Public Class frmImrMain
    Inherits System.Windows.Forms.Form

    Private Sub frmImrMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If frmPixelGetSet_picmemid >= 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Set on the first OnLoad; later calls return before MyBase.OnLoad, so the Load handler below
    ''' never runs twice.
    ''' </summary>
    Private loadedOnce As Boolean

    ''' <summary>Mono raises Load again each time ShowInTaskbar rebuilds the window (the screen capture); as on .NET, it runs once.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If loadedOnce Then Exit Sub
        loadedOnce = True
        MyBase.OnLoad(e)
    End Sub

    Private Sub frmImrMain_Load(ByVal sender As System.Object, ByVal _
       e As System.EventArgs) Handles MyBase.Load
        ' The marker files are given by relative path, so they are looked up in the current
        ' working directory; only their existence matters.
        If File.Exists("DebugImagingriumExe") Then
            DebugImagingriumExe = 1
        Else
            DebugImagingriumExe = 0
        End If

        If File.Exists("NoSaveFileDialog") Then
            NoSaveFileDialog = 1
        Else
            NoSaveFileDialog = 0
        End If

        Dim osPlatform As String
        osPlatform = My.Computer.Info.OSPlatform

        ' Case-insensitive substring test: "Win32NT" gives 1, "Unix" gives 0.
        If InStr(osPlatform, "NT", vbTextCompare) > 0 Then
            isWinsNT = 1
        Else
            isWinsNT = 0
        End If

        If (DebugImagingriumExe > 0) Then myMsgBox("OSPlatform" & vbCrLf & osPlatform, MsgBoxStyle.OkOnly, APPNAME)
        APPVER = Application.ProductVersion.ToString
        If APPVER = "" Or APPVER = "1.0.0.0" Then APPVER = "2.6.0.0"

        wScreen = My.Computer.Screen.Bounds.Width
        hScreen = My.Computer.Screen.Bounds.Height
        If (DebugImagingriumExe > 0) Then myMsgBox("APPVER,wScreen,hScreen=" & APPVER & "," & wScreen & "," & hScreen, MsgBoxStyle.OkOnly, APPNAME)

        exit_notate_imoutfn = True
        ' On failure, imrInitFalse is set and the form closes before any later setup runs.
        If Not (imrinit()) Then
            imrInitFalse = True
            Me.Close()
            Exit Sub
        End If
        btnStopDragDropProcPos.X = btnStopDragDropProc.Left
        btnStopDragDropProcPos.Y = btnStopDragDropProc.Top

        exit_notate_imoutfn = False
        If (tbImInFN.Text = "") Then tbImInFN.Text = DirProgram & "\imagingrium.jpg"

        notate_imoutfn()
        If (DebugImagingriumExe > 0) Then myMsgBox("notate_imoutfn() done", MsgBoxStyle.OkOnly, APPNAME)

        NewImageNum = 1
        ScCapNum = 1

        ' True only when lic_term_date is before cur_date and not within 1e-10 of 39397; And
        ' evaluates both sides.
        If (lic_term_date < cur_date And Math.Abs(lic_term_date - 39397) > 0.0000000001) Then
            imrColGainCToolStripMenuItem.Enabled = False
            WhiteBalanceToolStripMenuItem.Enabled = False
            frmPicShow.TransparentPb1ToolStripMenuItem.Enabled = False
            frmPicShow.TransparentPb2ToolStripMenuItem.Enabled = False
            IcoSaveToolStripMenuItem.Enabled = False
            IcoFramingToolStripMenuItem.Enabled = False

            imrOutLineWin()
        End If

    End Sub

End Class
