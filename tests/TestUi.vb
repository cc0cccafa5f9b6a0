Imports System.Collections.Generic

''' <summary>Answers the program's modal message boxes while a test runs a job.</summary>
Friend Module TestUi
    ''' <summary>
    ''' Runs action; each visible T that opens meanwhile (a modal dialog of the program) is handed
    ''' to answer. Returns how many were answered.
    ''' </summary>
    Friend Function Answering(Of T As Form)(ByVal answer As Action(Of T), ByVal action As Action) As Integer
        Dim n As Integer
        Dim tm As New Timer With {.Interval = 30}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If TypeOf f Is T AndAlso f.Visible Then
                                        n += 1
                                        answer(CType(f, T))
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
        Try
            action()
        Finally
            tm.Stop()
            tm.Dispose()
        End Try
        Return n
    End Function

    ''' <summary>
    ''' Runs action; each T that opens gets setup (when given), then its button btnName is
    ''' clicked. Returns how many were answered.
    ''' </summary>
    Friend Function Clicking(Of T As Form)(ByVal btnName As String, ByVal action As Action, Optional ByVal setup As Action(Of T) = Nothing) As Integer
        Return Answering(Of T)(Sub(f)
                                   If setup IsNot Nothing Then setup(f)
                                   CType(f.Controls.Find(btnName, True)(0), Button).PerformClick()
                               End Sub, action)
    End Function

    ''' <summary>
    ''' Runs action; each frmMsgDialog that opens meanwhile is answered with the button named
    ''' btnName (OK_Button or Cancel_Button), or with OK_Button where that one is hidden. Returns the
    ''' prompts that were shown.
    ''' </summary>
    Friend Function Answering(ByVal btnName As String, ByVal action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Answering(Of frmMsgDialog)(Sub(d)
                                       seen.Add(d.Label1.Text)
                                       Dim b As Button = CType(d.Controls.Find(btnName, True)(0), Button)
                                       If Not b.Visible Then b = CType(d.Controls.Find("OK_Button", True)(0), Button)
                                       b.PerformClick()
                                   End Sub, action)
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
        Application.SetCompatibleTextRenderingDefault(False)    ' as the program's start does
        AddHandler Application.ThreadException, Sub(s, e) Console.WriteLine("UI exception: " & e.Exception.ToString())
    End Sub

    Protected Sub New()
        frmPixelGetSet_picmemid = -1 : frmTranspCol_picmemid = -1 : frmRectSetting_picmemid = -1
        frmAffine_picmemid = -1 : RefreshPBatTimer_picmemid = -1
    End Sub
End Class
