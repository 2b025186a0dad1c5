Partial Public Class FLogin
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the amount read from a payment screenshot by OCR, or 0 when the screenshot is
    ''' rejected. Status messages go to Obj.Text. PayTime is the earlier payment time, and PicFile
    ''' is the earlier screenshot.
    ''' </summary>
    Private Function GetSupply(ByRef TextRecognizer As Object, ByRef Obj As Control, ByRef Form1 As Form, ByRef LongVer As Boolean, ByVal PayTime As String, ByVal PicFile As String) As Integer
        Dim iFree As Integer = 0
        Dim fileName As String
        Dim imageFile As String, ScoutImg As Bitmap
        Dim FileLength As Long
        Dim txt As String, txt_New As String
        Dim KSY As Double, i As Integer

' This is the file-picker loop. Dir returns only the file name, so a screenshot with the same name
' as PicFile counts as not updated, even if it is in another folder.
st001:

        FO.FileName = ""
        FO.ShowDialog()
        fileName = FO.FileName
        If Dir(fileName) = "" Or fileName = "" Then
            Beep()
            Exit Function
        End If

        If Dir(fileName) = Dir(PicFile) Then    '//////截图未更新！
            Obj.Text = "状态：您尚未再次支付补足差价！"
            ' iFree is local, so a single call allows five re-prompts. After the fifth, control
            ' falls through to the penalty counter below.
            If iFree < 5 Then
                iFree = iFree + 1
                GoTo st001
            End If
        Else
            GoTo st003
        End If

        ' BanI keeps its value between calls. The fourth exhaustion deletes ProgramInfos.dll,
        ' reports the user to the server, waits at most about 6 seconds, and then ends the
        ' application.
        BanI = BanI + 1
        If (BanI > 3) Then
            Obj.Text = "状态：您尚未再次支付补足差价！已经不道德地越位了，您已经被自动列为黑名单，除非付出代价解封，否则永久禁止使用了！"
            Kill(AppPath & "\ProgramInfos.dll")
            On Error Resume Next
            WB.Navigate("http://www.bribedex.example/kma/downs/AutoReg/autofill.php?d=" & "1&u=" & TUser.Text & "&app=" & "DCDocBatDo")
            Dim Dtime As DateTime
            Dtime = Now
            Do
                My.Application.DoEvents()
            Loop While DateDiff(DateInterval.Second, Dtime, Now) <= 6 AndAlso (WB.IsBusy = True Or WB.ReadyState <> WebBrowserReadyState.Complete)
            End
        Else
            Obj.Text = "状态：您尚未再次支付补足差价！请自知之明，勿越位！"
        End If
        Beep()
        Exit Function

st003:
        Dim FileTime As Date, PayTimeDate As Date

        FileTime = FileDateTime(fileName)
        PayTimeDate = CDate(PayTime)
        ' The screenshot file must be dated at least 30 seconds after PayTime. A payment at
        ' 10:00:00 with a file at 10:00:20 gives 20 and is rejected, and a file dated earlier than
        ' the payment is rejected too.
        If (DateDiff(DateInterval.Second, PayTimeDate, FileTime) < 30) Then
            Obj.Text = "状态：非法再次补足差价的扫码支付成功的截图！如误判，请联系QQ12345678人工协助。"
            Exit Function
        End If

        imageFile = fileName
        ScoutImg = New Bitmap(fileName)

        KSY = ScoutImg.Width / ScoutImg.Height

        ' The width-to-height ratio must be within 0.1 of 0.46. For example, 1080×2340 gives
        ' 0.4615 and passes, while 1080×1920 gives 0.5625, which is 0.1025 away, and is rejected.
        If Math.Abs(KSY - 0.46) > 0.1 Then
            Obj.Text = "状态：非法扫码支付成功截图！人工自助充值失败！请联系QQ12345678人工协助。"
            Exit Function
        End If

        ' i counts OCR attempts. The loop repeats only while no amount has been found and i is at
        ' most 10, so there are at most 11 attempts.
        Do
            i = i + 1
            Call TextRecognizer.LoadDocument(imageFile)

            ' This Resume Next stays active for the rest of the function.
            On Error Resume Next
            txt = TextRecognizer.GetText

            ' Double line breaks are removed repeatedly until the length stops changing. After
            ' that, the trial banner, line breaks, "&", "*DEMO*", quotes and spaces are stripped,
            ' so that keywords match across OCR spacing.
            Do
                FileLength = Len(txt)
                txt = Replace(txt, vbCrLf + vbCrLf, "")
            Loop While (FileLength <> Len(txt))
            txt = Replace(txt, "Produced with ByteScout Text Recognition SDK v1.8.0.242 [TRIAL]", "")
            txt = Replace(txt, vbCrLf, "")
            txt = Replace(txt, "&", "")
            txt = Replace(txt, "*DEMO*", "")
            txt = Replace(txt, """", "")
            txt = Replace(txt, " ", "")

            txt_New = txt

            If Trim(txt) = "" Then
                Obj.Text = "非法扫码支付成功截图！人工自助充值失败！请联系QQ12345678人工协助。"
                Exit Function
            End If

            Dim FileTime2 As Date
            Dim FiDa As Integer     ';交易日期和自动连接日期的时间间隔
            Dim UA As String()

            FileTime2 = FileDateTime(fileName)
            ' FiDa is the absolute age of the file in days. Over 24 days is rejected unless
            ' LongVer is set, and even with LongVer the Else branch below returns 0.
            FiDa = Math.Abs(DateDiff(DateInterval.Day, FileTime2, Now))
            If (FiDa > 24 And LongVer = False) Then
                Obj.Text = "状态：非法扫码支付成功截图！人工自助充值失败！请联系QQ12345678人工协助。"
                Exit Function
            End If

            If (FiDa <= 24) Then
                Dim Is50ver As Integer = 1
                ' Me.Tag holds two space-separated keyword lists separated by "|". i2 skips the
                ' last element, so "a b c " becomes a, b, c, "" and only a to c are checked.
                UA = Split(Me.Tag, "|")
                Dim FreeCurrent As String()
                Dim FRCW As String()
                FreeCurrent = Split(UA(0), " ")
                FRCW = Split(UA(1), " ")
                Dim i2 As Integer
                i2 = UBound(FreeCurrent) - 1
                Dim RoJu As Integer
                Dim ronew As Integer
                RoJu = UBound(FRCW)
                ronew = 1
                Is50ver = 0
                Dim j As Integer
                ' Each keyword must appear in the text. A missing one can still pass through a
                ' per-index fallback that tries substrings or OCR confusions, such as an inserted
                ' 火 or 二 read in place of 维. Otherwise ronew is replaced and the search stops.
                For j = 0 To i2
                    If InStr(txt_New, FreeCurrent(j)) = 0 Then
                        If j = 2 Then
                            If InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 1) + "火" + Mid(FreeCurrent(j), 2)) = 0 And InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 1)) = 0 And InStr(txt_New, Microsoft.VisualBasic.Right(FreeCurrent(j), 1)) = 0 Then
                                ronew = Rnd()
                                Exit For
                            End If
                        ElseIf j = 0 Then
                            If InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 3)) = 0 And InStr(txt_New, Mid(FreeCurrent(j), 2)) = 0 And InStr(txt_New, Mid(FreeCurrent(j), 4, 1)) = 0 Then
                                ronew = Rnd()
                                Exit For
                            End If
                        ElseIf j = 1 Then
                            If InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 1)) = 0 And InStr(txt_New, Microsoft.VisualBasic.Right(FreeCurrent(j), 2)) = 0 And InStr(txt_New, Replace(FreeCurrent(j), "维", "二")) = 0 Then
                                ronew = Rnd()
                                Exit For
                            End If
                        ElseIf j = 5 Then
                            If InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 2) + "时") = 0 And InStr(txt_New, Microsoft.VisualBasic.Left(FreeCurrent(j), 2) + "间") = 0 Then
                                ronew = Rnd()
                                Exit For
                            End If
                        Else
                            ronew = Rnd()
                            Exit For
                        End If
                    End If
                Next
                ' ronew is looked up as a whole word in the space-separated list in ChQRCode.Tag.
                ' A match selects the first screenshot format.
                If InStr(" " & ronew & " ", " " & ChQRCode.Tag & " ") <> 0 Then
                    Is50ver = 0
                    Dim CRM As Object

                    CRM = Label1.Tag
                    Dim CI1 As Integer
                    ' The anchor text from Label1.Tag is tried in progressively weaker forms until
                    ' one of them is found.
                    CI1 = InStr(txt_New, CRM)
                    If CI1 = 0 Then
                        CRM = Replace(CRM, "?", "")
                        CI1 = InStr(txt_New, CRM)
                        If CI1 = 0 Then
                            Dim CRM1 As Object
                            CRM1 = Replace(CRM, "火", "")
                            CI1 = InStr(txt_New, CRM1)
                            If CI1 = 0 Then
                                CRM1 = Replace(CRM, "-", "")
                                CI1 = InStr(txt_New, CRM1)
                                If CI1 = 0 Then
                                    CRM1 = Replace(CRM1, "-", "")
                                    CI1 = InStr(txt_New, CRM1)
                                    If CI1 = 0 Then
                                        CRM1 = Microsoft.VisualBasic.Left(Label1.Tag, 1) & Mid(Label1.Tag, 3, 1)
                                        CI1 = InStr(txt_New, CRM1)
                                        If CI1 = 0 Then
                                            CRM1 = "-" & Microsoft.VisualBasic.Left(CRM, 1)
                                            CI1 = InStr(txt_New, CRM1)
                                            If CI1 = 0 Then
                                                CRM1 = Mid(CRM, 3)
                                                CI1 = InStr(txt_New, CRM1)
                                                If CI1 = 0 Then
                                                    CRM1 = Microsoft.VisualBasic.Left(CRM, 1)
                                                    CI1 = InStr(txt_New, CRM1)
                                                    If CI1 = 0 Then
                                                        CRM1 = Mid(CRM, 3, 1)
                                                        CI1 = InStr(txt_New, CRM1)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    CRM = CRM1
                                Else
                                    CRM = CRM1
                                End If
                            Else
                                CRM = CRM1
                            End If
                        End If
                    End If
                    ' The amount is the number after the anchor, with dashes removed. For example,
                    ' "-12.50元" gives Val = 12.5.
                    KSY = Val(Replace(Mid(txt_New, CI1 + Len(CRM)), "-", ""))

                Else
                    ' This is the second format, which checks the keywords in FRCW. FRCW may be
                    ' shorter than i2, and an index error ends the loop through Err.Number.
                    ronew = CInt(ChQRCode.Tag)
                    For j = 0 To i2
                        On Error Resume Next
                        If InStr(txt_New, FRCW(j)) = 0 Then
                            If Err.Number Then
                                Exit For
                            End If
                            If j = 0 Then
                                If InStr(txt_New, Microsoft.VisualBasic.Left(FRCW(j), 1)) = 0 And InStr(txt_New, Mid(FRCW(j), 3)) = 0 Then
                                    ronew = Rnd()
                                    Exit For
                                End If
                            ElseIf j = 1 Then
                                If InStr(txt_New, Mid(FRCW(j), 2)) = 0 Then
                                    ronew = Rnd()
                                    Exit For
                                End If
                            ElseIf j = 2 Then
                                If InStr(txt_New, Mid(FRCW(j), 2, 2)) = 0 And InStr(txt_New, Mid(FRCW(j), 3)) = 0 Then
                                    ronew = Rnd()
                                    Exit For
                                End If
                            ElseIf j = 3 Then
                                If InStr(txt_New, Mid(FRCW(j), 2)) = 0 Then
                                    ronew = Rnd()
                                    Exit For
                                End If
                            Else
                                ronew = Rnd()
                                Exit For
                            End If

                        End If
                    Next
                    Dim CRM As Object

                    ' The anchor from BNReg.Tag is retried with up to two leading characters
                    ' dropped. The number is read starting one character past the anchor.
                    CRM = BNReg.Tag
                    Dim CI1 As Integer
                    CI1 = InStr(txt, CRM)
                    If CI1 = 0 Then
                        CRM = Mid(CRM, 2)
                        CI1 = InStr(txt, CRM)
                        If CI1 = 0 Then
                            CRM = Mid(CRM, 2)
                            CI1 = InStr(txt, CRM)
                        End If
                    End If
                    KSY = Val(Mid(txt, CI1 + Len(CRM) + 1))
                End If

                ' The empty Then branch keeps looping for another attempt.
                If KSY = 0 And i <= 10 Then

                Else
                    Exit Do
                End If

            Else
                Exit Function
            End If
        Loop

        If KSY = 0 Then
            Obj.Text = "状态：状态：校验失败，请联系QQ12345678人工充值。"
        Else
            ' CInt rounds to even, so 12.5 gives 12 and 13.5 gives 14.
            GetSupply = CInt(KSY)
        End If
    End Function

End Class
