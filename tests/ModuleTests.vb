''' <summary>
''' The picture-slot bookkeeping, the licence term check and the file codes of imrModule; the line
''' drawing and pixel copying of imrGraphicModule; the path and number strings of imrfnstrModule.
''' </summary>
Public Class ModuleTests
    Inherits UiTest
    ''' <summary>
    ''' Frees every slot 0 to PICSHOWMAX. Picmemid2Picnum -1 means no picture number is held, and
    ''' PicshowNewLoaded goes back to -2, the value the resource test also writes when it releases a
    ''' slot. The tests call this before and after, so slots taken by one test cannot fill up the
    ''' next.
    ''' </summary>
    Private Shared Sub FreeAllSlots()
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1
            PicshowNewLoaded(i) = -2
        Next
    End Sub

    <Fact>
    Public Sub SlotsAreReservedOncePerPictureNumberUntilFull()
        FreeAllSlots()
        ' The first get for picture number 7 reserves a slot. Later gets and checks for the same
        ' number must return that slot and never reserve a second one.
        Dim a As Integer = picnum2picmemid_get(7)
        Assert.Equal(a, picnum2picmemid_get(7))
        Assert.Equal(a, picnum2picmemid_check(7))
        ' Number 8 gets a slot of its own. A check for 9, which nobody has reserved, returns -1
        ' and reserves nothing.
        Assert.NotEqual(a, picnum2picmemid_get(8))
        Assert.Equal(-1, picnum2picmemid_check(9))
        ' There are PICSHOWMAX+1 slots and 7 and 8 hold two of them, so numbers 9 to 7+PICSHOWMAX
        ' take exactly the PICSHOWMAX-1 that are left. With PICSHOWMAX 3, for example, 9 and 10
        ' fill the last two of four.
        For n As Integer = 9 To 7 + PICSHOWMAX
            Assert.True(picnum2picmemid_get(n) >= 0)
        Next
        ' Once every slot is taken, a new number gets -1 and no held slot is overwritten.
        Assert.Equal(-1, picnum2picmemid_get(100))
        FreeAllSlots()
    End Sub

    <Fact>
    Public Sub NewBlankWindowTakesTheNextNumberAndItsSlot()
        FreeAllSlots()
        ' Picnumnext is the number the next new window takes. The call must give out 4 and leave 5
        ' behind.
        Picnumnext = 4
        Dim id As Integer = picshowNewandRGB("/tmp/blank.png", 5, 3, 3)
        Try
            Assert.True(id >= 0)
            Assert.Equal(5, Picnumnext)
            Assert.Equal(4, Picmemid2Picnum(id))
            Assert.StartsWith("IM05:blank", PicshowNew(id).picname)
            ' cbuf holds one red byte per pixel, so a 5 x 3 window has 15.
            Assert.Equal(15, cbuf(id).r.Length)
            ' A window's picname leads back to its own slot, unlike the negative codes that plain
            ' file paths give in the next test.
            Assert.Equal(id, fn2picmemid(PicshowNew(id).picname))
        Finally
            ' Runs even when an assertion fails, so the window and its slot never outlive the
            ' test.
            PicshowNew(id).Dispose()
            FreeAllSlots()
        End Try
    End Sub

    <Fact>
    Public Sub LicenceTermRefusesOnlyAfterTheLastDay()
        ' Both arguments are OLE Automation day numbers, so today + 10 is ten days later.
        Dim today As Double = Date.Today.ToOADate
        Assert.Equal(0, imrLicenseComment(39397, today))
        ' A term that ends today is still accepted with 0.
        Assert.Equal(0, imrLicenseComment(today, today))
        ' A future term returns the days that are left, here 10.
        Assert.Equal(10, imrLicenseComment(today + 10, today))
        Dim result As Integer
        ' One day past the term, a message box opens and the call returns -1. The box is answered
        ' with OK so that the modal dialog does not block the test.
        Dim shown = TestUi.Answering("OK_Button", Sub() result = imrLicenseComment(today - 1, today))
        Assert.Equal(-1, result)
        Assert.Single(shown)
    End Sub

    <Fact>
    Public Sub FileCodesTellImageFileOtherFileMissingFileAndBadFolder()
        ' The folder is reused from run to run, and CreateDirectory does nothing when it already
        ' exists.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "imrcodes")
        Directory.CreateDirectory(dir)
        Dim png As String = IO.Path.Combine(dir, "a.png")
        Using b As New Bitmap(3, 2)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(IO.Path.Combine(dir, "a.txt"), "x")
        ' Each negative code stands for one case: -1 an existing image file with no window, -2 an
        ' existing file that is not an image, -3 a missing file in an existing folder, and -4 a
        ' folder that does not exist.
        Assert.Equal(-1, fn2picmemid(png))
        Assert.Equal(-2, fn2picmemid(IO.Path.Combine(dir, "a.txt")))
        Assert.Equal(-3, fn2picmemid(IO.Path.Combine(dir, "none.png")))
        Assert.Equal(-4, fn2picmemid(IO.Path.Combine(dir, "nodir", "none.png")))
        ' fnim2wh returns the size text and also hands the width and height back through its ByRef
        ' arguments.
        Dim w, h As Integer
        Assert.Equal("Size: 3 x 2", fnim2wh(png, w, h))
        Assert.Equal(3, w) : Assert.Equal(2, h)
    End Sub

    ''' <summary>
    ''' Whether action ends within two seconds on a worker thread, so that a loop that never ends
    ''' fails the test instead of hanging the run. A looping action ends on an exception once the
    ''' test has disposed its image.
    ''' </summary>
    Private Shared Function Finishes(ByVal action As Action) As Boolean
        ' The action's exception is kept here and thrown again on the test thread, so a failure on
        ' the worker still fails the test.
        Dim failure As Exception = Nothing
        Dim t As New System.Threading.Thread(Sub()
                                                 Try
                                                     action()
                                                 Catch ex As Exception
                                                     failure = ex
                                                 End Try
                                             End Sub) With {.IsBackground = True}
        t.Start()
        ' If the join times out after 2000 ms, the line loop is taken as never ending. Because the
        ' thread is a background thread, it cannot keep the test process alive.
        If Not t.Join(2000) Then Return False
        If failure IsNot Nothing Then Throw failure
        Return True
    End Function

    <Fact>
    Public Sub LinesAndAlphaLinesPastTheRightOrBottomEdgeEndAtTheEdge()
        FreeAllSlots()
        Dim id As Integer = picshowNewandRGB("/tmp/lines.png", 10, 6, 3)
        Try
            Dim im As Image = PicshowNew(id).pb1.Image
            Dim c As BGRACOL
            c.a = 255 : c.r = 255
            ' The line runs from (2,1) to (14,3) on a 10-wide image. At the last column, x 9, y is
            ' 1 + 7 * 2 / 12, about 2.2, so pixel (9,2) must be red. The colour has a 255 and r
            ' 255, with g and b left at 0.
            Assert.True(Finishes(Sub() imrSetLine(im, c, 2, 1, 14, 3, id, 0)))      ' shallow, past the right edge
            ' Going down from (0,0) to (2,9) on a 6-high image, x at row 5 is 5 * 2 / 9, about
            ' 1.1, so pixel (1,5) must be red.
            Assert.True(Finishes(Sub() imrSetLine(im, c, 0, 0, 2, 9, id, 0)))       ' steep, past the bottom edge
            Assert.Equal(Color.Red.ToArgb(), CType(im, Bitmap).GetPixel(9, 2).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), CType(im, Bitmap).GetPixel(1, 5).ToArgb())
            ' Only alpha is written, 7 here. At x 9, y is 4 + 9 / 12 = 4.75, so the test expects
            ' row 5.
            Assert.True(Finishes(Sub() imrSetLineAlpha(im, 7, 0, 4, 12, 5, id)))     ' shallow, past the right edge
            Assert.True(Finishes(Sub() imrSetLineAlpha(im, 9, 8, 0, 8, 8, id)))      ' steep, past the bottom edge
            Assert.Equal(7, CType(im, Bitmap).GetPixel(9, 5).A)
            Assert.Equal(9, CType(im, Bitmap).GetPixel(8, 1).A)
            ' The slot's alpha buffer is row-major with width 10, so pixel (8,1) is index 18. The
            ' line must reach the buffer as well as the bitmap.
            Assert.Equal(CByte(9), cbuf(id).a(1 * 10 + 8))
        Finally
            ' Setting the entry to Nothing keeps later clean-up loops from touching a disposed
            ' form.
            PicshowNew(id).Dispose() : PicshowNew(id) = Nothing
            FreeAllSlots()
        End Try
    End Sub

    <Fact>
    Public Sub PixelsOfA24BitBitmapAreCopiedOutAndARegionIsWrittenBackAlone()
        ' A 24-bit bitmap has no alpha channel, so this checks the copy on a format without one.
        Using b As New Bitmap(3, 2, Imaging.PixelFormat.Format24bppRgb)
            For y As Integer = 0 To 1
                For x As Integer = 0 To 2
                    ' Red is 10x+1, green is 20y+2 and blue is 3. In row-major order, red repeats
                    ' 1, 11, 21 in each row and green is 2 for row 0 and 22 for row 1, as the next
                    ' assertions expect.
                    b.SetPixel(x, y, Color.FromArgb(10 * x + 1, 20 * y + 2, 3))
                Next
            Next
            Dim c As ARGBBUF
            c.r = New Byte(5) {} : c.g = New Byte(5) {} : c.b = New Byte(5) {} : c.a = New Byte(5) {}
            Dim t As BGRACOL
            Dim im As Image = b
            Assert.Equal(0, im2argbbuf(im, 0, 0, 3, 2, c, t))
            Assert.Equal(New Byte() {1, 11, 21, 1, 11, 21}, c.r)
            Assert.Equal(New Byte() {2, 2, 2, 22, 22, 22}, c.g)
            ' The first buffer entry changes, then a 1 x 1 region at (1,1) is written back. The
            ' test expects that pixel to become (200, 2, 3), taken from buffer index 0 rather than
            ' the index of (1,1), whose green would be 22.
            c.r(0) = 200
            Assert.Equal(0, imfromargbbuf(im, 1, 1, 1, 1, c, t))                    ' one pixel at (1, 1)
            Assert.Equal(Color.FromArgb(200, 2, 3).ToArgb(), b.GetPixel(1, 1).ToArgb())
            ' Pixel (2,0) lies outside the region and must keep its (21, 2, 3).
            Assert.Equal(Color.FromArgb(21, 2, 3).ToArgb(), b.GetPixel(2, 0).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub NetworkRootsAndLargeNumbersGiveStringsWithoutAnError()
        ' An unreachable network share root gives an empty string and no exception.
        Assert.Equal("", fnCorrectDirNameOnly_woyen("\\nosuchserver27\share"))
        Assert.Equal("100", Double2String(100, 8))
        ' With 8, the decimal point is written as "p", and a whole number has no fraction part.
        Assert.Equal("21p25", Double2String(21.25, 8))
        ' The underbar form writes "_" for the point and shows 300000 in full, not with an
        ' exponent.
        Assert.Equal("300000_5", Double2UnderbarString(300000.5))
    End Sub
End Class
