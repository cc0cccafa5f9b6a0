Imports System.Collections.Generic

''' <summary>Answers the program's modal message boxes while a test runs a job.</summary>
Friend Module TestUi
    ''' <summary>
    ''' Runs action; each frmMsgDialog that opens meanwhile is answered with the button named
    ''' btnName (OK_Button or Cancel_Button), or with OK_Button where that one is hidden. Returns the
    ''' prompts that were shown.
    ''' </summary>
    Friend Function Answering(ByVal btnName As String, ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer With {.Interval = 30}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   Dim d As frmMsgDialog = TryCast(f, frmMsgDialog)
                                   If d IsNot Nothing AndAlso d.Visible Then
                                       seen.Add(d.Label1.Text)
                                       Dim b As Button = CType(d.Controls.Find(btnName, True)(0), Button)
                                       If Not b.Visible Then b = CType(d.Controls.Find("OK_Button", True)(0), Button)
                                       b.PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function
End Module

''' <summary>
''' The base of the test classes: an exception in an event handler (a form's Load, a timer tick)
''' goes to the console instead of Mono's modal exception dialog, which nothing would answer, and
''' each test starts with no tool dialog bound to an image window, as the program starts.
''' </summary>
Public MustInherit Class UiTest
    Shared Sub New()
        AddHandler Application.ThreadException, Sub(s, e) Console.WriteLine("UI exception: " & e.Exception.ToString())
    End Sub

    Protected Sub New()
        frmPixelGetSet_picmemid = -1 : frmTranspCol_picmemid = -1 : frmRectSetting_picmemid = -1
        frmAffine_picmemid = -1 : RefreshPBatTimer_picmemid = -1
    End Sub
End Class
