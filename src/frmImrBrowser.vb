' Shows the HTML manual in a browser control with toolbar buttons for page top, back, forward and
' keyword search, where back and forward move between remembered scroll positions, not between
' pages. Positions are kept in a ring of NHIST+1 slots as fractions of the page height scaled to
' SCROLLMAX, and are rescaled to the page's current height when used. curp marks the current slot,
' and cntb and cntf count the usable entries behind it and ahead of it. Browser events and every
' button first save the present position through set_histtop, then move. Search writes a copy of
' the manual with numbered anchors to a temporary file and jumps between them, and that file is
' deleted on a new keyword or when the form closes.
Imports System.Text
Imports System.IO
Public Class frmImrBrowser
    ''' <summary>
    ''' hist_top has NHIST+1 slots, indices 0 to 32, and set_histtop keeps cntb plus cntf at or
    ''' below NHIST.
    ''' </summary>
    Private Const NHIST As Integer = 32
    ''' <summary>
    ''' Full scale of a stored position: 0 is the page top and SCROLLMAX is the whole scroll height.
    ''' </summary>
    Private Const SCROLLMAX As Double = 2147483647
    ''' <summary>
    ''' Tolerance in pixels: a position within 3 pixels of the current entry counts as the same
    ''' place and is not saved again.
    ''' </summary>
    Private Const EPSSCROLLTOP = 3

    Public webbrowser1ON As Boolean

    Private hist_top(NHIST) As Integer ' offset ratio top of page: 0 - SCROLLMAX
    Private lastp As Integer 'index of last page for forward history
    Private curp As Integer  'index of current page 
    Private cntf As Integer  'number of history for forward button
    Private cntb As Integer  'number of history for back button
    Private histdir As Integer 'direction of history 0:fix, 1:forward, -1:back
    Private man_path As String

    Private manTemp As String

    Private Sub frmImrBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cntf = 0
        cntb = 0
        curp = 0
        hist_top(curp) = 0
        lastp = NHIST

        ' The manual file depends on the culture, and man_path is also the source that search
        ' copies.
        If cultureCur = "ja-JP" Then
            man_path = System.IO.Path.Combine(DirProgram, "ImrManual.html")
        Else
            man_path = System.IO.Path.Combine(DirProgram, "imrManEng.html")
        End If
        WebBrowser1.Url = New Uri(man_path)
        Me.Width = 864
        Me.Height = 448
        histdir = 1
        setbtnenable()
        webbrowser1ON = False
    End Sub

    Private Sub frmImrBrowser_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Removes the search copy of the manual if a search made one.
        If My.Computer.FileSystem.FileExists(manTemp) Then _
        My.Computer.FileSystem.DeleteFile(manTemp)
        WebBrowser1.Dispose()

    End Sub

    Private Sub frmImrBrowser_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        With Me.WebBrowser1
            .Top = .Margin.Top + Me.ToolStrip1.Size.Height
            .Left = 0
            .Width = Me.ToolStrip1.Size.Width
            ' NHIST is used here only as a further 32-pixel reduction of the height.
            .Height = Me.Height - Me.ToolStrip1.Size.Height - .Margin.Top - .Margin.Bottom - NHIST
        End With
    End Sub

    Private Sub WebBrowser1_Navigating(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        Dim htop As Integer
        ' The first navigation starts before any document exists, so there is no position to keep.
        If WebBrowser1.Document Is Nothing OrElse WebBrowser1.Document.Body Is Nothing Then Exit Sub
        ' Saves the reader's place on the page being left, unless it already matches the current
        ' entry.
        htop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(htop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)
    End Sub

    Private Sub WebBrowser1_Navigated(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles WebBrowser1.Navigated
        Dim htop As Integer
        ' Records the position in the newly shown document as a new entry when it differs from the
        ' current one.
        htop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(htop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)
        setbtnenable()
        histdir = 0
    End Sub

    ''' <summary>
    ''' Pushes a position as the new current entry, leaving the back and forward entries around it
    ''' in place.
    ''' </summary>
    Private Sub set_histtop(ByVal scrolltop As Integer)
        Dim ahtop As Integer 'hist_top
        Dim lhtop As Integer 'last hist_top
        Dim index As Integer 'index
        Dim i As Integer 'loop counter
        Dim j As Integer 'loop counter
        ahtop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(ahtop - scrolltop) <= EPSSCROLLTOP Then Exit Sub

        ' Advances to the next slot, wrapping 32 to 0. cntb is capped at NHIST and cntf is reduced
        ' so that the back and forward entries still fit in the ring without overlapping.
        curp += 1
        lastp += 1
        cntb += 1
        If curp > NHIST Then curp = 0
        If lastp > NHIST Then lastp = 0
        If cntb > NHIST Then cntb = NHIST
        If cntf > NHIST - cntb Then cntf = NHIST - cntb

        ' If the new position equals the next forward entry, it is treated as moving onto that
        ' entry and uses up one forward entry. Otherwise the forward entries are shifted up one
        ' slot, highest first so that none is overwritten, which keeps them after the inserted
        ' entry.
        If cntf > 0 Then
            lhtop = histtop2scrolltop(hist_top(curp))
            If Math.Abs(lhtop - scrolltop) <= EPSSCROLLTOP Then
                cntf -= 1
            Else
                For i = cntf - 1 To 0 Step -1
                    index = curp + i
                    index = index Mod (NHIST + 1)
                    j = index + 1
                    j = j Mod (NHIST + 1)
                    hist_top(j) = hist_top(index)
                Next
            End If
        End If
        hist_top(curp) = get_histtop(scrolltop)
    End Sub

    Private Sub go_scrolltop(ByVal histtop As Integer)
        Dim scrollHeight As Long
        Dim scrollTop As Long
        scrollHeight = WebBrowser1.Document.Body.ScrollRectangle.Height
        ' Rounded inverse of get_histtop. A histtop of 0 gives 0, the page top.
        scrollTop = (histtop * scrollHeight + SCROLLMAX \ 2) \ SCROLLMAX
        WebBrowser1.Document.Body.ScrollTop = scrollTop
    End Sub

    Private Function get_histtop(ByVal scrolltop As Integer) As Integer
        Dim histtop As Long
        Dim scrollHeight As Long
        scrollHeight = WebBrowser1.Document.Body.ScrollRectangle.Height
        ' Rounded ratio of pixels to height. For scrolltop 500 and height 2000:
        ' (500*2147483647+1000)\2000 = 536870912, a quarter of SCROLLMAX.
        histtop = (scrolltop * CLng(SCROLLMAX) + scrollHeight \ 2) \ scrollHeight
        Return histtop
    End Function

    Private Function histtop2scrolltop(ByVal histtop As Integer) As Integer
        Dim scrollHeight As Long
        Dim scrollTop As Long
        ' On any failure, such as no document loaded, the function ends without a Return and
        ' yields 0.
        Try
            scrollHeight = WebBrowser1.Document.Body.ScrollRectangle.Height
            ' Example: (536870912*2000 + 1073741823)\2147483647 = 500 pixels for a page 2000 high.
            scrollTop = (histtop * scrollHeight + SCROLLMAX \ 2) \ SCROLLMAX
            Return CInt(scrollTop)
        Catch ex As Exception
        End Try
    End Function

    Private Sub frmImrBrowser_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
    End Sub

    Private Sub frmImrBrowser_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
    End Sub

    Private Sub tsbTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbTop.Click
        pagetop()
    End Sub

    Private Sub pagetop()
        Dim ahtop As Integer

        If WebBrowser1.Document Is Nothing Then Exit Sub ' no page loaded (no HTML engine)
        histdir = 0

        ' Saves the current place first, so that Back can return to it after the jump.
        ahtop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(ahtop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)

        go_scrolltop(0)

        ' Pushes the top as an entry only if the current entry is not already the top.
        ahtop = histtop2scrolltop(hist_top(curp))
        If ahtop > EPSSCROLLTOP Then set_histtop(0)

    End Sub

    Private Sub tsbBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbBackward.Click
        pageback()
    End Sub

    Private Sub pageback()

        ' Without back entries the button does nothing, even though it stays clickable.
        If cntb <= 0 Then Exit Sub

        histdir = -1

        Dim ahtop As Integer
        ahtop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(ahtop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)
        ' histb runs after the save above. When that save pushed a new entry, Back therefore lands
        ' on the entry before it.
        go_scrolltop(hist_top(histb()))
        setbtnenable()

    End Sub

    Private Function histb() As Integer
        ' Moves back one slot, wrapping 0 to 32, and turns one back entry into a forward entry.
        ' With no back entries it stays on curp.
        If cntb <= 0 Then Return curp
        cntf += 1
        cntb -= 1
        curp -= 1
        If curp < 0 Then curp = NHIST
        lastp -= 1
        If lastp < 0 Then lastp = NHIST
        Return curp
    End Function

    Private Sub tsbForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbForward.Click
        pageforward()
    End Sub

    Private Sub pageforward()
        If cntf <= 0 Then Exit Sub

        histdir = 1

        Dim ahtop As Integer
        ahtop = histtop2scrolltop(hist_top(curp))
        If Math.Abs(ahtop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)
        ' histf runs after the save, mirroring pageback.
        go_scrolltop(hist_top(histf()))
        setbtnenable()

    End Sub

    Private Function histf() As Integer
        ' Moves forward one slot, wrapping 32 to 0, and turns one forward entry into a back entry.
        If cntf <= 0 Then Return curp
        cntf -= 1
        cntb += 1
        curp += 1
        If curp > NHIST Then curp = 0
        lastp += 1
        If lastp > NHIST Then lastp = 0
        Return curp
    End Function

    ''' <summary>
    ''' Only the colour shows whether back or forward history exists, and the buttons themselves
    ''' stay enabled.
    ''' </summary>
    Private Sub setbtnenable()
        If cntf > 0 Then
            tsbForward.ForeColor = System.Drawing.Color.Black
        Else
            tsbForward.ForeColor = System.Drawing.Color.DarkGray
        End If
        If cntb > 0 Then
            tsbBackward.ForeColor = System.Drawing.Color.Black
        Else
            tsbBackward.ForeColor = System.Drawing.Color.DarkGray
        End If
    End Sub

    Private Sub tsbFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFind.Click
        ' These statics persist between clicks, so clicking again with the same keyword steps to
        ' the next match.
        Static nFound As Integer   'number of found places
        Static searchKey As String 'current search keyword
        Static iFound As Integer   'index of current found place
        Static nTemp As Integer    'serial number of temporary manual file
        Dim s As String
        Dim m As Integer
        Dim t As String
        Dim amantemp As String ' text of manual to be chopped
        Dim rest As String
        Dim mantemp_url As String
        Dim i As Integer
        Dim j As Integer

        If Trim(tstbSearch.Text) = "" Then Exit Sub
        ' A new keyword drops the old copy. nTemp gives the new copy its own file name and its own
        ' anchor names.
        If Not (searchKey = tstbSearch.Text) Then
            If My.Computer.FileSystem.FileExists(manTemp) Then _
            My.Computer.FileSystem.DeleteFile(manTemp)
            searchKey = tstbSearch.Text
            nTemp += 1
            iFound = 1
            nFound = 0
            manTemp = System.IO.Path.Combine(DirProgram, "__imrBrowserTemp" & nTemp & ".html")
        Else
            ' Same keyword: step to the next match, wrapping to the first with two beeps after the
            ' last.
            iFound += 1
            If iFound > nFound Then
                iFound = 1
                Beep()
                Beep()
            End If
        End If

        mantemp_url = "imrINDEX" + CStr(nFound)

        ' nFound is 0 only when no copy exists yet for this keyword, so the marked copy is built
        ' once for each keyword.
        If nFound = 0 Then
            t = "" 'text of chopped manual 
            ' Read as code page 932, and matched case-insensitively through CompareMethod.Text.
            amantemp = My.Computer.FileSystem.ReadAllText(man_path, Encoding.GetEncoding(932))
            m = InStr(amantemp, searchKey, CompareMethod.Text)
            If m < 1 Then
                If cultureCur = "ja-JP" Then
                    myMsgBox("""" + searchKey + """は見つかりません。", MsgBoxStyle.OkOnly, APPNAME)
                Else
                    myMsgBox("""" + searchKey + """ cannot be found.", MsgBoxStyle.OkOnly, APPNAME)
                End If
                Exit Sub
            End If

            ' amantemp always starts at the current match. With text "ab KEY cd KEY": t gets "ab
            ' ", then "KEY cd ", and finally the trailing "KEY" is appended after the loop.
            Do While m > 0

                nFound += 1
                t = t + Strings.Left(amantemp, m - 1)
                mantemp_url = "imrINDEX" + CStr(nTemp) + "x" + CStr(nFound)
                s = "<a name=""" + mantemp_url + """></a>"
                amantemp = Strings.Right(amantemp, Len(amantemp) - m + 1)
                i = InStr(amantemp, "<", CompareMethod.Text)
                j = InStr(amantemp, ">", CompareMethod.Text)
                ' When a ">" comes before the next "<", the match lies inside a tag, so no anchor
                ' is placed there.
                If i > j Then
                    ' The count is undone, so the next anchor reuses this number and the names
                    ' stay consecutive.
                    nFound -= 1
                Else
                    i = InStr(amantemp, "<a ", CompareMethod.Text)
                    j = InStr(amantemp, "/a>", CompareMethod.Text)
                    ' The match is inside link text (also the last link, with no "<a " after it), so
                    ' the anchor goes before the enclosing "<a " and anchors are never nested.
                    If i > j Or (i = 0 And j > 0) Then
                        ' The anchor goes in front of the last "<a " already copied to t.
                        i = InStrRev(t, "<a ", -1, CompareMethod.Text)
                        rest = Strings.Right(t, Len(t) - i + 1)
                        t = Strings.Left(t, i - 1)
                        t = t + s + rest
                    Else
                        t = t + s
                    End If
                End If

                ' Starts searching just past the match at the head of amantemp. In the example,
                ' InStr(4, "KEY cd KEY", "KEY") gives 8.
                m = InStr(searchKey.Length + 1, amantemp, searchKey, CompareMethod.Text)
            Loop

            t = t + amantemp
            My.Computer.FileSystem.WriteAllText(manTemp, t, False, Encoding.GetEncoding(932))
            Application.DoEvents()
            mantemp_url = "imrINDEX" + CStr(nTemp) + "x" + CStr(iFound)
            ' Opens the copy at the first anchor, because iFound is 1 for a new keyword.
            WebBrowser1.Url = New Uri(manTemp + "#" + mantemp_url)
            Try
                ' Up to three attempts, with one second each, until the browser reports the copy
                ' as its page, navigating again after each failed attempt.
                For i = 0 To 2
                    WebBrowser1.Refresh()
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(1000)
                    If WebBrowser1.Url Is Nothing Then Exit For ' no page loaded (no HTML engine)
                    If WebBrowser1.Url.LocalPath = manTemp Then Exit For
                    WebBrowser1.Navigate(manTemp + "#" + mantemp_url)
                Next i
            Catch ex As Exception
                myMsgBox(ex.Message, MsgBoxStyle.OkOnly, APPNAME)
                ' The next click with this keyword then starts again at match 1.
                iFound = 0
            End Try
        Else
            ' The copy already exists, so only the anchor changes.
            mantemp_url = "imrINDEX" + CStr(nTemp) + "x" + CStr(iFound)
            WebBrowser1.Navigate(manTemp + "#" + mantemp_url)
        End If

        ' Records where the jump landed as a history entry.
        set_curhisttop()
        histdir = 0

    End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Records the loaded page's position so that back and forward include it.
        set_curhisttop()
    End Sub

    Private Sub set_curhisttop()
        Dim ahtop As Integer
        ' Errors are ignored, for example while the document or its body is not yet available.
        Try
            ahtop = histtop2scrolltop(hist_top(curp))
            If Math.Abs(ahtop - WebBrowser1.Document.Body.ScrollTop) > EPSSCROLLTOP Then set_histtop(WebBrowser1.Document.Body.ScrollTop)
            setbtnenable()
        Catch ex As Exception
        End Try
    End Sub
End Class
