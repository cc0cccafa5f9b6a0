Imports System.Collections.Generic
Imports System.Globalization
Imports System.Threading

''' <summary>
''' The dialogs take their layout and texts from their .resx files: English under en-US, Japanese
''' under the invariant culture that the program sets for Japanese.
''' </summary>
Public Class ResourceTests
    Inherits UiTest

    <Theory>
    <InlineData("en-US", "Rotate", "Create", "Cancel", "Find", "Japanese")>
    <InlineData("", "回転", "作成", "キャンセル", "検索", "日本語")>
    Public Sub DialogsOpenWithTheTextsOfTheUiCulture(ByVal cul As String, ByVal rotate As String, ByVal create As String,
                                                     ByVal cancel As String, ByVal find As String, ByVal jp As String)
        Dim oldUi As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim oldCur As String = cultureCur
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(cul)
        cultureCur = IIf(cul = "", "ja-JP", "en-US")
        For i As Integer = 0 To PICSHOWMAX
            Picmemid2Picnum(i) = -1 : PicshowNewLoaded(i) = -2
        Next
        Dim id As Integer = picshowNewandRGB("/tmp/resx.png", 8, 6, 3)
        Dim forms As New List(Of Form)
        ' Mono hands an exception in a form's Load to Application.ThreadException.
        Dim errors As New List(Of Exception)
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(s, e) errors.Add(e.Exception)
        AddHandler Application.ThreadException, onError
        Try
            Assert.True(id >= 0)
            frmAffine_picmemid = id
            Dim af As New frmAffine : forms.Add(af) : af.Show()
            Assert.Equal(rotate, af.btnExe.Text)
            PicshowNew(id).wRect = 8 : PicshowNew(id).hRect = 6   ' the caller sets the rectangle
            Dim rs As New frmRectSetting With {.picmemid = id} : forms.Add(rs) : rs.Show()
            Assert.Equal(cancel, rs.Button2.Text)
            Dim ni As New frmNewImage : forms.Add(ni) : ni.Show()
            Assert.Equal(create, ni.btnOK.Text)
            Dim ab As New frmAboutImr With {.termDate = 20071111} : forms.Add(ab) : ab.Show()
            Assert.Equal(jp, ab.rbJp.Text)
            If DirProgram = "" Then DirProgram = IO.Path.GetTempPath()   ' set by imrinit in the program
            Dim br As New frmImrBrowser : forms.Add(br) : br.Show()
            Assert.Equal(find, br.tsbFind.Text)
            ' The message box sizes itself from its auto-sized label.
            Dim md As New frmMsgDialog With {.MBStyle = MsgBoxStyle.YesNo} : forms.Add(md)
            md.Label1.Text = New String("w"c, 80)
            md.Show()
            Assert.True(md.Label1.Width > 200)
            Assert.True(md.Width >= md.Label1.Width + 28)
            Assert.True(md.OK_Button.Top > md.Label1.Bottom)
            ' The language dialog's Load starts the whole program, so it is only made here.
            Dim lang As New frmImrJporEn : forms.Add(lang)
            Assert.Equal(16, lang.Icon.Width)
            Assert.Empty(errors)
        Finally
            RemoveHandler Application.ThreadException, onError
            For Each f As Form In forms
                f.Dispose()
            Next
            frmAffine_picmemid = -1
            frmRectSetting_picmemid = -1
            If id >= 0 Then PicshowNew(id).Dispose() : PicshowNew(id) = Nothing : Picmemid2Picnum(id) = -1 : PicshowNewLoaded(id) = -2
            cultureCur = oldCur
            Thread.CurrentThread.CurrentUICulture = oldUi
        End Try
    End Sub

End Class
