Imports System.Windows.Forms
Imports Xunit
Imports priviria

''' <summary>
''' frmImQuality, frmDDSameFN and frmPixVal driven through their own buttons and entry points.
''' The forms are shown (modeless), because a button clicks only when it can be selected.
''' </summary>
Public Class FormsTests
    Inherits UiTest

    ''' <summary>
    ''' Looks the button up by name among the form's direct child controls only; a name that is not
    ''' there gives Nothing, and the PerformClick call then throws a NullReferenceException.
    ''' </summary>
    Private Shared Sub click(ByVal f As Form, ByVal btnName As String)
        CType(f.Controls(btnName), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ImQuality_OK_StoresJpegQualityAndSetsFlag()
        Dim f As New frmImQuality
        ImQualityBeSet = False
        ' Jpeg_quality starts at 98, so the assertion can tell the stored 77 apart from the
        ' earlier value.
        Jpeg_quality = 98
        f.frmSet("JPG")
        ' The spinner is set after frmSet, because frmSet writes its own starting value into it
        ' (the GIF test sees that value).
        CType(f.Controls("nudImQuality"), NumericUpDown).Value = 77
        f.Show()
        click(f, "btnOK")
        Assert.True(ImQualityBeSet)
        Assert.Equal(77, Jpeg_quality)
    End Sub

    <Fact>
    Public Sub ImQuality_Gif_ClampsStoredValueAndOKStoresIt()
        Dim f As New frmImQuality
        ' A stored 9 is above the GIF range, so frmSet must bring both the shown value and the
        ' Maximum down to 5.
        Gif_quality = 9
        f.frmSet("GIF")
        Dim nud As NumericUpDown = CType(f.Controls("nudImQuality"), NumericUpDown)
        Assert.Equal(5D, nud.Value)
        Assert.Equal(5D, nud.Maximum)
        ' 2 is below the new maximum of 5, so the spinner accepts it unchanged.
        nud.Value = 2
        f.Show()
        click(f, "btnOK")
        Assert.True(ImQualityBeSet)
        Assert.Equal(2, Gif_quality)
    End Sub

    <Fact>
    Public Sub ImQuality_Cancel_ClearsFlagAndKeepsQuality()
        Dim f As New frmImQuality
        Jpeg_quality = 60
        f.frmSet("JPG")
        ImQualityBeSet = True          ' a stale True from an earlier save
        ' The spinner moves to 10. If Cancel stored it, Jpeg_quality would read 10 instead of 60.
        CType(f.Controls("nudImQuality"), NumericUpDown).Value = 10
        f.Show()
        click(f, "btnCancel")
        Assert.False(ImQualityBeSet)
        Assert.Equal(60, Jpeg_quality)
    End Sub

    ''' <summary>
    ''' Each button sets how2doSameFN to its own FNSAME value: OverWriteYes 2, OverWriteNo -2,
    ''' AskAlways 1 and ProcEnd -1.
    ''' </summary>
    <Theory>
    <InlineData("btnOverWriteYes", 2)>
    <InlineData("btnOverWriteNo", -2)>
    <InlineData("btnAskAlways", 1)>
    <InlineData("btnProcEnd", -1)>
    Public Sub DDSameFN_EachButtonGivesItsAnswer(ByVal btnName As String, ByVal expected As Integer)
        Dim f As New frmDDSameFN
        f.Show()
        click(f, btnName)
        ' CInt turns the FNSAME enum into the integer that InlineData supplies.
        Assert.Equal(expected, CInt(f.how2doSameFN))
    End Sub

    <Fact>
    Public Sub DDSameFN_ClosedWithoutAnswer_StopsTheRun()
        Dim f As New frmDDSameFN
        f.how2doSameFN = FNSAME.OverWriteYes   ' left over from an earlier run
        f.Show()
        ' Closing with no button clicked must replace the stale OverWriteYes with ProcEnd, so a
        ' batch cannot go on with an old answer.
        f.Close()
        Assert.Equal(FNSAME.ProcEnd, f.how2doSameFN)
    End Sub

    <Fact>
    Public Sub PixVal_ShowsGridOfCbufAroundZoomedPoint()
        Const id As Integer = 20
        Dim pv As New frmPicShow
        ' A 4 x 3 image at zoom 2, so PixVal halves display coordinates to reach image pixels.
        pv.Wimorg = 4 : pv.Himorg = 3 : pv.pb1disp_zoom = 2
        PicshowNew(id) = pv
        Dim n As Integer
        With cbuf(id)
            ' Twelve entries hold the 4 x 3 pixels row by row, at index y * 4 + x. Red of pixel
            ' (x, y) is 10 + y * 4 + x, so row 1 holds red values 14 to 17.
            ReDim .r(11) : ReDim .g(11) : ReDim .b(11) : ReDim .a(11)
            For n = 0 To 11
                .r(n) = 10 + n : .g(n) = 100 + n : .b(n) = 200 + n : .a(n) = 255
            Next
        End With
        Dim f As New frmPixVal
        f.picmemid = id
        Dim tb As Control = f.Controls("tbPixVal")
        Try
            ' Display (4, 2) at zoom x2 is image pixel (2, 1); columns 0..4, column 4 is outside.
            f.PixVal(4, 2)
            ' Row 1 gives red for x = 0 to 3 and "-" for x = 4, which is past the width of 4.
            ' After the bar, the same row gives the green values.
            Assert.Contains("    1    14   15   16   17    - |     1   104  105  106  107    -", tb.Text)
            ' Row -1 lies above the image, so every cell in it is "-".
            Assert.Contains("   -1     -    -    -    -    - |", tb.Text)
            ' (-1, -1) shows the same point again with the current data.
            cbuf(id).r(6) = 99
            f.PixVal(-1, -1)
            Assert.Contains("    1    14   15   99   17    - |", tb.Text)
        Finally
            ' PicshowNew and cbuf are shared arrays, so slot 20 is emptied for the tests that run
            ' later.
            PicshowNew(id) = Nothing
            cbuf(id) = Nothing
            f.Dispose()
            pv.Dispose()
        End Try
    End Sub

End Class
