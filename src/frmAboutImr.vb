''' <summary>
''' Shows product, licensee and license-term details in English or Japanese and records whether the
''' user accepts the license conditions. The public termDate must be set before the form loads,
''' because Load splits it once into the year, month and day fields that both language routines
''' read. The current culture picks the starting language, and the radio buttons refill every label
''' when switched. The buttons set the agreement state, and only the closing handler copies it back
''' to the settings flag.
''' </summary>
Public NotInheritable Class frmAboutImr
    Public termDate As Integer
    Private Y As Integer
    Private m As Integer
    Private d As Integer
    Private alreadyAgreed As Boolean

    Private Sub frmAboutImr_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starting from the stored flag means closing the window without pressing a button writes
        ' the same value back.
        If My.Settings.LicAgreeFlag = True Then
            alreadyAgreed = True
        Else
            alreadyAgreed = False
        End If

        ' A negative termDate gets fixed placeholder parts so DateSerial in the English routine
        ' still receives a valid year, month and day.
        If termDate < 0 Then
            Y = 1900
            m = 11
            d = 11
        Else
            ' termDate is read as a YYYYMMDD integer using integer division, e.g. 1020304 gives Y
            ' = 102, m = (1020304 - 1020000) \ 100 = 3, d = 304 - 300 = 4.
            Y = CInt(termDate \ 10000)
            m = CInt((termDate - (Y * 10000)) \ 100)
            d = CInt((termDate - Y * 10000 - m * 100))
        End If

        ' Initialize the AboutBox to display the product information from the assembly information.
        ' Change assembly information settings for your application through either:
        ' - Project->Properties->Application->Assembly Information
        ' - AssemblyInfo.vb
        Dim strApplicationTitle As String
        ' An empty assembly title falls back to the assembly file name without extension.
        If My.Application.Info.Title <> "" Then
            strApplicationTitle = My.Application.Info.Title
        Else
            strApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("{0} ", strApplicationTitle)

        ' Only an exact "ja-JP" culture string starts in Japanese; every other culture starts in
        ' English.
        If cultureCur = "ja-JP" Then
            rbJp.Checked = True
            Call JpAboutImr()
        Else
            rbEn.Checked = True
            Call EnAboutImr()
        End If

    End Sub

    ''' <summary>
    ''' Both paths only write My.Settings.LicAgreeFlag; whether it is saved is left to the settings
    ''' system.
    ''' </summary>
    Private Sub frmAboutImr_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If alreadyAgreed = True Then
            My.Settings.LicAgreeFlag = True
        Else
            My.Settings.LicAgreeFlag = False
        End If
    End Sub

    ''' <summary>
    ''' Closing immediately hands the new agreement state to the FormClosing handler.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        alreadyAgreed = True
        Me.Close()
    End Sub

    Private Sub NGButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NGButton.Click
        alreadyAgreed = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for both the button being checked and the one being unchecked, so the
    ''' Checked test keeps only the selected language from refilling.
    ''' </summary>
    Private Sub rbEn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbEn.CheckedChanged
        If rbEn.Checked Then
            Call EnAboutImr()
        End If
    End Sub

    Private Sub EnAboutImr()
        ' The generic-owner wording from the other language is detected and replaced with this
        ' language's phrasing; any other owner string is shown as is.
        If InStr(lic_owner, "不特定者") > 0 Then
            lblLicensee.Text = "License Owner: unspecified person who tries to confirm the operation of this software"
        Else
            lblLicensee.Text = "License Owner: " & lic_owner
        End If
        ' This particular value is reported as having no limit instead of being formatted as a
        ' date.
        If termDate = 20071111 Then
            lblTerminationDay.Text = "License Termination: No Limitation"
        Else
            ' "MMMM" yields the month name in the current thread culture, followed by day and
            ' year.
            lblTerminationDay.Text = "License Termination: " & DateSerial(Y, m, d).ToString("MMMM") & " " & CStr(d) & ", " & CStr(Y)
        End If
        LabelProductName.Text = "Product Name: imagingrium Image Processing Software"
        LabelVersion.Text = String.Format("Version Number: Ver.{0}", APPVER)
        LabelCopyright.Text = "(C) Copyright Kenji Morita, 2007-2008"
        LabelCompanyName.Text = "Company Name: Sample Works"
        TextBoxDescription.Text = "Conditions of use:    Without permission of the developer, all of or every part of this product is prohibited from any " _
                                  & " duplication, any remaking, any duplication of the remaking, any remaking of the duplication, any " _
                                  & " reverse engineering and any reconstruction through the reverse engineering. Further, any software via the above prohibited behavior is not allowed to distribute." & vbCrLf _
                                  & "    The developer, the sales company and the distributors of this software do not take responsibility for any trouble from its direct or indirect usage." & vbCrLf _
                                  & "    The copyright and the intellectual property rights of this software are owned by Kenji " _
                                  & " Morita, who is the developer and is registered at 1-2-3 Sample-cho Example-shi, " _
                                  & " Japan.     URL: " _
                                  & " http://www.sample-works.example/"

        ' Button captions follow the flag as loaded, not alreadyAgreed, so they stay unchanged
        ' until the form is closed and reopened.
        If My.Settings.LicAgreeFlag = False Then
            OKButton.Text = "Agree"
            NGButton.Visible = True
            NGButton.Text = "Disagree"
        Else
            OKButton.Text = "OK"
            NGButton.Visible = False
        End If
    End Sub

    Private Sub rbJp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbJp.CheckedChanged
        If rbJp.Checked Then
            Call JpAboutImr()
        End If
    End Sub

    Private Sub JpAboutImr()
        ' Mirror of the English check: the English generic-owner phrase is replaced by Japanese
        ' wording.
        If InStr(lic_owner, "unspecified person") > 0 Then
            lblLicensee.Text = "本ソフトウエアのライセンス所有者: 本ソフトウエアの動作確認を希望する不特定者様"
        Else
            lblLicensee.Text = "本ソフトウエアのライセンス所有者: " & lic_owner
        End If
        If termDate = 20071111 Then
            lblTerminationDay.Text = "本ソフトウエアのライセンス終了期日: 無期限"
        Else
            ' Year, month and day are passed to Formatnchar with widths 4, 2 and 2 and joined with
            ' the Japanese year, month and day markers.
            lblTerminationDay.Text = "本ソフトウエアのライセンス終了期日: " & Formatnchar(4, Y, "0000") _
                & "年" & Formatnchar(2, m, "0") & "月" & Formatnchar(2, d, "0") & "日"
        End If
        LabelProductName.Text = "製品名: imagingrium 画像処理ソフトウエア"
        LabelVersion.Text = String.Format("バージョン番号: Ver.{0}", APPVER)
        LabelCopyright.Text = "著作権表示: (C) Copyright 森田健二 (Morita, Kenji), 2007-2008"
        LabelCompanyName.Text = "会社名：　サンプル工房"
        TextBoxDescription.Text = "使用の条件:　本ソフトウエアのすべて、あるいは、一部に対し、下記開発者に許可なく無断で、複製、改竄、改竄の複製、複製の改竄、リバースエンジニアリング、および、リバースエンジニアリングによるソフトウエア構築をする行為を禁じます。さらに、前記行為により作成されたソフトウエアの販売、および、使用を禁じます。" & vbCrLf _
                & "  本ソフトウエアの開発者、販売会社、そして、その代理店は、本ソフトウエアの直接、または、間接的な使用により起こった問題について、一切の責任を負わないものとします。" & vbCrLf _
                & "　例示市見本町１番地２に在籍する本ソフトウエアの開発者である森田健二は、本ソフトウェアに関する著作権、その他の知的所有権等の一切の権利を保有しています。          URL: " _
                & " http://www.sample-works.example/"

        ' As in the English routine, the unagreed state shows both buttons and the agreed state
        ' hides the second.
        If My.Settings.LicAgreeFlag = False Then
            OKButton.Text = "同意する"
            NGButton.Visible = True
            NGButton.Text = "同意しない"
        Else
            OKButton.Text = "OK"
            NGButton.Visible = False
        End If
    End Sub

End Class
