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
