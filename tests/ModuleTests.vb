''' <summary>The picture-slot bookkeeping, the licence term check and the file codes of imrModule.</summary>
Public Class ModuleTests
    Inherits UiTest
    Private Shared Sub FreeAllSlots()
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1
            PicshowNewLoaded(i) = -2
        Next
    End Sub

    <Fact>
    Public Sub SlotsAreReservedOncePerPictureNumberUntilFull()
        FreeAllSlots()
        Dim a As Integer = picnum2picmemid_get(7)
        Assert.Equal(a, picnum2picmemid_get(7))
        Assert.Equal(a, picnum2picmemid_check(7))
        Assert.NotEqual(a, picnum2picmemid_get(8))
        Assert.Equal(-1, picnum2picmemid_check(9))
        For n As Integer = 9 To 7 + PICSHOWMAX
            Assert.True(picnum2picmemid_get(n) >= 0)
        Next
        Assert.Equal(-1, picnum2picmemid_get(100))
        FreeAllSlots()
    End Sub

    <Fact>
    Public Sub NewBlankWindowTakesTheNextNumberAndItsSlot()
        FreeAllSlots()
        Picnumnext = 4
        Dim id As Integer = picshowNewandRGB("/tmp/blank.png", 5, 3, 3)
        Try
            Assert.True(id >= 0)
            Assert.Equal(5, Picnumnext)
            Assert.Equal(4, Picmemid2Picnum(id))
            Assert.StartsWith("IM05:blank", PicshowNew(id).picname)
            Assert.Equal(15, cbuf(id).r.Length)
            Assert.Equal(id, fn2picmemid(PicshowNew(id).picname))
        Finally
            PicshowNew(id).Dispose()
            FreeAllSlots()
        End Try
    End Sub

    <Fact>
    Public Sub LicenceTermRefusesOnlyAfterTheLastDay()
        Dim today As Double = Date.Today.ToOADate
        Assert.Equal(0, imrLicenseComment(39397, today))
        Assert.Equal(0, imrLicenseComment(today, today))
        Assert.Equal(10, imrLicenseComment(today + 10, today))
        Dim result As Integer
        Dim shown = TestUi.Answering("OK_Button", Sub() result = imrLicenseComment(today - 1, today))
        Assert.Equal(-1, result)
        Assert.Single(shown)
    End Sub

    <Fact>
    Public Sub FileCodesTellImageFileOtherFileMissingFileAndBadFolder()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "imrcodes")
        Directory.CreateDirectory(dir)
        Dim png As String = IO.Path.Combine(dir, "a.png")
        Using b As New Bitmap(3, 2)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(IO.Path.Combine(dir, "a.txt"), "x")
        Assert.Equal(-1, fn2picmemid(png))
        Assert.Equal(-2, fn2picmemid(IO.Path.Combine(dir, "a.txt")))
        Assert.Equal(-3, fn2picmemid(IO.Path.Combine(dir, "none.png")))
        Assert.Equal(-4, fn2picmemid(IO.Path.Combine(dir, "nodir", "none.png")))
        Dim w, h As Integer
        Assert.Equal("Size: 3 x 2", fnim2wh(png, w, h))
        Assert.Equal(3, w) : Assert.Equal(2, h)
    End Sub
End Class
