''' <summary>
''' Straightens a scanned page image in several passes over files in a working folder. AdjustImage
''' splits a tab-separated command, makes a small preview and a 1000-wide working copy, turns
''' wider-than-tall copies 90 degrees, and asks DetectBound for the dark frame round the page.
''' GetRect then prepares the band bmp.bmp on which AdjustMe measures a skew angle, and the
''' full-size image is rotated by that angle and written out. The three exits that skip rotation
''' apply the same threshold, brightness, resize and resolution steps. The four module fields carry
''' settings and GetRect's margin between these methods and across calls, so AdjustImage must set
''' them before DetectBound and GetRect run.
''' </summary>
Module AdjustAngle
    ''' <summary>
    ''' Largest share of dark pixels a scan line may hold and still count as past the frame.
    ''' AdjustImage sets it from the border percentage (Border 20 gives 0.2). DetectBound fills it
    ''' from Banj when it is zero, and resets it to 0.2 whenever it is called with bj zero, so the
    ''' value persists and changes across calls.
    ''' </summary>
    Private BanjieValue As Double
    ''' <summary>
    ''' Threshold level shared by the module. AdjustImage sets it from the fourth command field, and
    ''' DetectBound falls back to YZ when it is zero. GetRect and the final Old step of the rotation
    ''' path binarise with it.
    ''' </summary>
    Private TYuzhiText As Integer
    ''' <summary>
    ''' Nonzero turns on the edge strips, which AdjustImage saves before rotating and pastes over
    ''' the rotated image afterwards.
    ''' </summary>
    Private ChNoWhitevalue As Integer
    ''' <summary>
    ''' Distance in pixels from the right edge to the rightmost dark pixel GetRect found. It is only
    ''' written on success, so a failed GetRect leaves the previous value (zero before any success),
    ''' and that value then sizes the edge strips.
    ''' </summary>
    Private MyWd As Integer
    ''' <summary>
    ''' Cmd must hold at least 19 tab-separated fields: input path, output path, working folder,
    ''' threshold, border percent, and two values for AdjustMe (the second a percentage). These are
    ''' followed by the two values for AdjustBrightnessAndContrast, a resolution, a target width and
    ''' eight flags. The OutFile argument is overwritten from field 1, and the outcome is the files
    ''' written, not a return value.
    ''' </summary>
    Public Function AdjustImage(ByVal Cmd As String, Optional ByVal OutFile As String = "")
        Dim s(), OutW As String
        Dim t As String
        Dim BlackX, BlackY, BlackW, BlackH As Long
        Dim YuZhi As Boolean
        Dim X As Long
        Dim InFile As String
        Dim Color As Integer
        Dim TmpW As Long
        Dim lastInFile As String
        Dim W As Long
        Dim Chang As Integer, Kuan As Integer
        Dim C, DeG As Long
        Dim IsRotate As Boolean
        Dim Angle As Double
        Dim LValue As Double
        Dim L1 As Long
        Dim L2 As Long
        Dim CutEdge As Boolean
        Dim RealRatio As Double
        Dim EdgeW As Double
        Dim AngCou As Double
        Dim OutFileExt As String
        Dim OutFileExt1 As String
        Dim Border As Integer
        Dim SizeAngle As Boolean
        Dim BanValue As Object
        Dim Dotext As Double
        Dim RealPers As Double
        Dim Comp, Contr As Integer
        Dim AdjustResolo As Integer
        Dim ResolWidth As String
        Dim Old, FenLei, CultY, ChuLi3D, Dlt1, NotG1, ResolRete As Integer
        Dim ExL, ExL1, ExL2 As Integer
        Dim KzNm, KzNm1, KzNm2 As String

        ' Split has no limit, so extra fields are ignored. Fewer than 19 fields raise an error
        ' here, before any On Error handler is active.
        s = Split(Cmd, vbTab)
        InFile = s(0)
        OutW = s(1)
        t = s(2)
        TYuzhiText = CInt(s(3))
        Border = CInt(s(4))
        ' Border is a percentage: 20 becomes 0.2, the dark-share limit DetectBound compares scan
        ' lines against.
        BanjieValue = Border / 100
        Dotext = CDbl(s(5))
        ' RealPers arrives as a percentage and is handed to AdjustMe as a fraction, e.g. 85
        ' becomes 0.85.
        RealPers = CDbl(s(6)) / 100
        Comp = CInt(s(7))
        Contr = CInt(s(8))
        AdjustResolo = CInt(s(9))

        ' Zero in the resolution field means 300, so every later AdjustResolo test passes.
        If AdjustResolo = 0 Then
            AdjustResolo = 300
        End If

        ResolWidth = s(10)
        ' Val, unlike CInt, reads an empty or non-numeric field as 0, so these flags default to
        ' off.
        Old = Val(s(11))
        FenLei = Val(s(12))
        ChNoWhitevalue = Val(s(13))
        CultY = Val(s(14))
        ChuLi3D = Val(s(15))
        Dlt1 = Val(s(16))
        NotG1 = Val(s(17))
        ResolRete = Val(s(18))

        ' 16777215 is &HFFFFFF, white, the fill for the 90 degree turn.
        Color = 16777215

        ' OutFileExt names the full-size image the finishing steps load. lastInFile names the
        ' image GetRect and the FenLei reload read. All three names start at the input.
        lastInFile = InFile
        OutFile = OutW
        OutFileExt = lastInFile
        OutFileExt1 = lastInFile

        If Dlt1 <> 0 Then
            RemoveHand(lastInFile)
        End If

        ' W holds the full-size image; Chang is its width and Kuan its height.
        ImgW.LoadImageFromFile(OutFileExt1, W, 0)
        ImgW.GetImageWidth(W, Chang)
        ImgW.GetImageHeight(W, Kuan)
        L1 = Chang
        L2 = Kuan

        On Error Resume Next
        ' LValue is the width-to-height ratio that keeps every resize proportional.
        LValue = Chang / Kuan

        If Err.Number <> 0 Then
            Exit Function
        End If

        ' Fit into 485 by 437 for the small preview bmp.bmp. For example, 3508 by 2480 (ratio
        ' 1.4145) becomes 485 by 343, which already fits the height limit.
        If L1 > 485 Then
            L1 = 485
            L2 = L1 / LValue
        End If

        If L2 > 437 Then
            L2 = 437
            L1 = L2 * LValue
        End If

        On Error Resume Next
        ' ResampleToNewImage leaves W untouched and puts the copy in TmpW. A zero handle means the
        ' copy failed, and the function stops without writing output.
        ImgW.ResampleToNewImage(W, TmpW, L1, L2, 100)
        If TmpW = 0 Then
            Exit Function
        End If

        On Error Resume Next
        ImgW.SaveImageToBmpFile(TmpW, t & "\bmp.bmp", ImgW.SystemEnum.windows, 1, False)

        ' The working copy Tmp.bmp is 1000 wide with the same ratio: 3508 by 2480 gives 1000 by
        ' 707.
        If Chang <> 1000 Then
            L1 = 1000
            L2 = L1 / LValue
        End If

        IsRotate = False

        On Error Resume Next
        ImgW.ResampleToNewImage(W, TmpW, L1, L2, 100)
        If TmpW = 0 Then
            Exit Function
        End If
        On Error Resume Next
        ImgW.SaveImageToBmpFile(TmpW, t & "\Tmp.bmp", ImgW.SystemEnum.windows, 1, False)

        On Error Resume Next
        ' AngCou maps working-copy pixels back to full size: 3508 / 1000 = 3.508, so a frame edge
        ' at x = 100 in Tmp.bmp lies at x = 351 in the original.
        AngCou = Chang / L1  '缩小的倍数，等比

        If Err.Number <> 0 Then
            Exit Function
        End If

        ' A working copy wider than tall is turned 90 degrees. W itself is rotated in place and
        ' saved to OutFile as a quality-90 JPEG, and from then on OutFile is the full-size source
        ' instead of the input.
        If L1 > L2 Then
            IsRotate = True
            On Error Resume Next
            ImgW.RotateImage(W, 90, Color)

            ' After the turn the aspect ratio inverts, so 1000 wide means 1000 * LValue high; 3508
            ' by 2480 gives 1000 by 1414. L1 and L2 take that size for the frame check below.
            ImgW.ResampleToNewImage(W, TmpW, 1000, 1000 * LValue, 100)
            L1 = 1000
            L2 = 1000 * LValue
            On Error Resume Next
            ImgW.SaveImageToBmpFile(TmpW, t & "\Tmp.bmp", ImgW.SystemEnum.windows, 1, False)
            On Error Resume Next
            ImgW.SaveImageToJpgFile(W, OutFile, 90, 1)

            OutFileExt = OutFile
            ' After the turn the original height is the new width, so the scale factor becomes
            ' Kuan / 1000, e.g. 2480 / 1000 = 2.48.
            AngCou = Kuan / 1000
        Else
            ' For an unrotated image, GetRect works on the 1000-wide Tmp.bmp rather than the
            ' full-size input.
            lastInFile = t & "\Tmp.bmp"
        End If

        BlackX = 0
        BlackY = 0
        BlackW = 0
        BlackH = 0
        ' The frame is measured on Tmp.bmp, so BlackX to BlackH are in working-copy pixels and
        ' need AngCou to reach full size. DetectBound returns True whenever it completes, so YuZhi
        ' is True from here on.
        YuZhi = DetectBound(t & "\Tmp.bmp", BlackX, BlackY, BlackW, BlackH, 0, "", 0, 0.2, 128)
        ' With CultY set, a frame of zero width or height triggers one more detection pass, with
        ' BanValue as its bj argument.
        If CultY <> 0 Then
            If BlackW <= 0 Or BlackH <= 0 Then
                BlackX = 0
                BlackY = 0
                BlackW = 0
                BlackH = 0
                YuZhi = DetectBound(t & "\Tmp.bmp", BlackX, BlackY, BlackW, BlackH, 0, "", BanValue, 0.2, 128)
            End If
        End If

        ' With no usable frame the run stops here. Only the preview and working copies have been
        ' written, and in the rotated case OutFile already holds the turned image.
        If BlackW <= 0 Or BlackH <= 0 Then
            Exit Function
        End If

        ' A frame under 35% of the working copy in either direction stops the run: with L1 = 1000,
        ' a BlackW of 300 gives 0.3.
        If BlackW / L1 < 0.35 Or BlackH / L2 < 0.35 Then
            Exit Function
        End If

        If YuZhi Then
            If FenLei <> 0 Then
                On Error Resume Next
                ' DrawPicZone gets the full-size image with the frame scaled by AngCou, written to
                ' OutFile, and Tmp.bmp with the unscaled frame, so both stay in step. OutFile then
                ' becomes the full-size source.
                DrawPicZone(OutFileExt, OutFile, BlackX * AngCou, BlackY * AngCou, BlackW * AngCou, BlackH * AngCou, 95)

                On Error Resume Next
                DrawPicZone(t & "\Tmp.bmp", t & "\Tmp.bmp", BlackX, BlackY, BlackW, BlackH, 95)

                lastInFile = t & "\Tmp.bmp"

                OutFileExt = OutFile
            Else
                On Error Resume Next
                DrawPicZone(t & "\Tmp.bmp", t & "\Tmp.bmp", BlackX, BlackY, BlackW, BlackH, 95)

                lastInFile = t & "\Tmp.bmp"
            End If
        End If

        ' FenLei rebuilds the preview from the framed Tmp.bmp with the same 485 by 437 fit as
        ' before, overwriting bmp.bmp. TmpW now holds that reloaded image and is resized in place.
        If FenLei <> 0 Then

            OutFileExt1 = lastInFile
            ImgW.LoadImageFromFile(OutFileExt1, TmpW, 0)
            ImgW.GetImageWidth(TmpW, L1)
            ImgW.GetImageHeight(TmpW, L2)
            ImgW.GetImageWidth(TmpW, Chang)
            ImgW.GetImageHeight(TmpW, Kuan)
            L1 = Chang
            L2 = Kuan

            On Error Resume Next
            LValue = Chang / Kuan

            If Err.Number <> 0 Then
                Exit Function
            End If

            If L1 > 485 Then
                L1 = 485
                L2 = L1 / LValue
            End If

            If L2 > 437 Then
                L2 = 437
                L1 = L2 * LValue
            End If

            On Error Resume Next
            ImgW.ResampleImage(TmpW, L1, L2, 100)
            On Error Resume Next
            ImgW.SaveImageToBmpFile(TmpW, t & "\bmp.bmp", ImgW.SystemEnum.windows, 1, False)
        End If

        ' TmpW is brought to 1000 wide, keeping its ratio, and saved as Tmp.bmp. Without FenLei it
        ' is already 1000 wide, so only L1 and L2 are refreshed.
        SizeAngle = True
        ImgW.GetImageWidth(TmpW, Chang)
        ImgW.GetImageHeight(TmpW, Kuan)
        L1 = Chang
        L2 = Kuan

        LValue = Chang / Kuan

        If L1 <> 1000 Then
            L1 = 1000
            On Error Resume Next
            L2 = L1 / LValue
        End If

        On Error Resume Next

        ImgW.ResampleImage(TmpW, L1, L2, 100)
        On Error Resume Next

        ImgW.SaveImageToBmpFile(TmpW, t & "\Tmp.bmp", ImgW.SystemEnum.windows, 1, False)
        ' GetRect reloads lastInFile into W and rewrites bmp.bmp as the band AdjustMe measures.
        ' Its result decides whether the rotation path runs at all, and it must come before the
        ' strip sizes below because it sets MyWd.
        CutEdge = GetRect(lastInFile, W, t)
        SizeAngle = True
        If ChNoWhitevalue <> 0 Then
            ' RealRatio converts MyWd toward full-size pixels. BlackW 800, AngCou 3.508 and L1
            ' 1000 give 2.806, so MyWd 20 makes strips about 36 px deep (20 * 2.806 * 0.65).
            RealRatio = BlackW * AngCou / L1
            EdgeW = MyWd * RealRatio * 0.65
            ' Strips of 2 px or less are skipped, and SizeAngle then stops the paste-back after
            ' rotation; with MyWd still 0 this always happens.
            If EdgeW <= 2 Then
                SizeAngle = False
            Else

                On Error Resume Next
                ' Four strips are saved from the full-size source at quality 80. Bottom, left and
                ' right strips are 0.65 of the scaled margin deep and the top strip 0.5. The
                ' bottom and right strips start that depth in from the frame's scaled height and
                ' width.
                DrawPicZone(OutFileExt, t & "\BB.bmp", 0, BlackH * AngCou - MyWd * RealRatio * 0.65, BlackW * AngCou, MyWd * RealRatio * 0.65, 80)

                On Error Resume Next
                DrawPicZone(OutFileExt, t & "\LL.bmp", 0, 0, MyWd * RealRatio * 0.65, BlackH * AngCou, 80)

                On Error Resume Next
                DrawPicZone(OutFileExt, t & "\Top.bmp", 0, 0, BlackW * AngCou, MyWd * RealRatio * 0.5, 80)

                On Error Resume Next
                DrawPicZone(OutFileExt, t & "\RR.bmp", BlackW * AngCou - MyWd * RealRatio * 0.65, 0, MyWd * RealRatio * 0.65, BlackH * AngCou, 80)
            End If
        End If

        ' GetRect found no dark pixel, so the image is finished unrotated.
        If Not CutEdge Then
            GetWidHeight(OutFileExt, Chang, Kuan)
            LValue = Chang / Kuan
            If ResolRete <> 0 Then
                ' ResolRete resizes to the requested width keeping the ratio: ResolWidth 2000 with
                ' LValue 0.707 gives 2000 by 2829.
                Chang = CInt(ResolWidth)
                On Error Resume Next
                Kuan = Chang / LValue

            End If


            ' The threshold (fixed at 128 here), brightness/contrast and resolution steps go into
            ' Bmp.bmp, which then replaces the source. On Windows Bmp.bmp and bmp.bmp name the
            ' same file, so this overwrites the preview.
            If (Contr <> 0 Or Comp <> 0) Or Old Then

                ImgW.LoadImageFromFile(OutFileExt, W, 0)
                If Old Then

                    ImgW.threshold(W, 128)

                End If
                If Contr <> 0 Or Comp <> 0 Then
                    ImgW.AdjustBrightnessAndContrast(W, Comp, Contr)
                End If
                If AdjustResolo <> 0 Then
                    ImgW.SetImageResolution(W, AdjustResolo)
                End If
                ImgW.SaveImageToBmpFile(W, t & "\Bmp.bmp", ImgW.SystemEnum.windows, 1, False)
                OutFileExt = t & "\Bmp.bmp"
            End If

            ImgW.LoadImageFromFile(OutFileExt, W, 0)

            If ResolRete <> 0 Then
                ImgW.ResampleImage(W, Chang, Kuan, 1)
            End If

            If AdjustResolo <> 0 Then
                ImgW.SetImageResolution(W, AdjustResolo)
            End If

            ' The result is always first written as a quality-90 JPEG in the working folder, then
            ' copied or converted to OutFile.
            ImgW.SaveImageToJpgFile(W, t & "\Jpg.jpg", 90, 1)
            ' The format is chosen from the text after the last dot: "out.JPEG" gives "jpeg",
            ' which contains "jp", so the JPEG is copied as is. Any other extension goes through
            ' BmpToJpg. With no dot InStrRev gives 0, and the whole path is tested.
            ExL = InStrRev(OutFile, ".")
            KzNm = Mid(OutFile, ExL + 1)
            KzNm = LCase(KzNm)
            If InStr(KzNm, "jp") Then
                On Error Resume Next
                FileCopy(t & "\Jpg.jpg", OutFile)
            Else
                On Error Resume Next
                BmpToJpg(t & "\Jpg.jpg", OutFile, 88, False)
            End If

            Exit Function
        End If


        ' From here CutEdge is True. W is reloaded from the band in bmp.bmp and AdjustMe gets a
        ' clone X, so W stays available for a second attempt.
        ImgW.LoadImageFromFile(t & "\bmp.bmp", W, 0)

        ImgW.CloneImage(W, X)

        Angle = AdjustMe(X, CutEdge, True, Dotext, RealPers)
        ' CutEdge is checked again after AdjustMe. When it is False, a fresh clone is measured
        ' with the third argument False, and if CutEdge is still False the image is finished
        ' unrotated.
        If Not CutEdge Then
            ImgW.CloneImage(W, X)
            Angle = AdjustMe(X, CutEdge, False, Dotext, RealPers)

        End If

        ' Same unrotated finish as above, reached when CutEdge is False after AdjustMe.
        If Not CutEdge Then
            GetWidHeight(OutFileExt, Chang, Kuan)
            LValue = Chang / Kuan
            If ResolRete <> 0 Then

                Chang = CInt(ResolWidth)
                On Error Resume Next
                Kuan = Chang / LValue
            End If

            If (Contr <> 0 Or Comp <> 0) Or Old Then
                ImgW.LoadImageFromFile(OutFileExt, W, 0)
                If Old Then
                    ImgW.threshold(W, 128)
                End If
                If Contr <> 0 Or Comp <> 0 Then
                    ImgW.AdjustBrightnessAndContrast(W, Comp, Contr)
                End If
                If AdjustResolo <> 0 Then
                    ImgW.SetImageResolution(W, AdjustResolo)
                End If
                ImgW.SaveImageToBmpFile(W, t & "\Bmp.bmp", ImgW.SystemEnum.windows, 1, False)
                OutFileExt = t & "\Bmp.bmp"
            End If
            ImgW.LoadImageFromFile(OutFileExt, W, 0)
            If ResolRete <> 0 Then
                ImgW.ResampleImage(W, Chang, Kuan, 1)
            End If
            If AdjustResolo <> 0 Then
                ImgW.SetImageResolution(W, AdjustResolo)
            End If
            ImgW.SaveImageToJpgFile(W, t & "\Jpg.jpg", 90, 1)

            ExL1 = InStrRev(OutFile, ".")
            KzNm1 = Mid(OutFile, ExL1 + 1)
            KzNm1 = LCase(KzNm1)
            If InStr(KzNm1, "jp") Then
                On Error Resume Next
                FileCopy(t & "\Jpg.jpg", OutFile)

            Else
                On Error Resume Next
                BmpToJpg(t & "\Jpg.jpg", OutFile, 88, False)

            End If

            Exit Function
        End If

        ' An angle of exactly 0 skips rotation and finishes the same way, here with the ResolRete
        ' resize also applied before Bmp.bmp is written.
        If Angle = 0 Then
            GetWidHeight(OutFileExt, Chang, Kuan)
            LValue = Chang / Kuan
            If ResolRete <> 0 Then
                Chang = CInt(ResolWidth)
                On Error Resume Next
                Kuan = Chang / LValue
            End If

            If (Contr <> 0 Or Comp <> 0) Or Old Then
                ImgW.LoadImageFromFile(OutFileExt, W, 0)

                If Old Then
                    ImgW.threshold(W, 128)
                End If
                If Contr <> 0 Or Comp <> 0 Then
                    ImgW.AdjustBrightnessAndContrast(W, Comp, Contr)
                End If
                If AdjustResolo <> 0 Then
                    ImgW.SetImageResolution(W, AdjustResolo)
                End If
                If ResolRete <> 0 Then
                    ImgW.ResampleImage(W, Chang, Kuan, 1)
                End If
                ImgW.SaveImageToBmpFile(W, t & "\Bmp.bmp", ImgW.SystemEnum.windows, 1, False)
                OutFileExt = t & "\Bmp.bmp"
            End If

            ImgW.LoadImageFromFile(OutFileExt, W, 0)

            If ResolRete <> 0 Then
                ImgW.ResampleImage(W, Chang, Kuan, 1)
            End If

            If AdjustResolo <> 0 Then
                ImgW.SetImageResolution(W, AdjustResolo)
            End If
            ImgW.SaveImageToJpgFile(W, t & "\Jpg.jpg", 90, 1)

            ExL2 = InStrRev(OutFile, ".")
            KzNm2 = Mid(OutFile, ExL2 + 1)
            KzNm2 = LCase(KzNm2)
            If InStr(KzNm2, "jp") Then
                On Error Resume Next
                FileCopy(t & "\Jpg.jpg", OutFile)

            Else
                On Error Resume Next
                BmpToJpg(t & "\Jpg.jpg", OutFile, 88, False)


            End If

            Exit Function
        End If


        ' The rotation path works on the full-size source: the input, or OutFile after a 90 degree
        ' turn or a FenLei frame cut. A zero W means the load failed.
        ImgW.LoadImageFromFile(OutFileExt, W, 0)

        If W Then
            If (Contr <> 0 Or Comp <> 0) Then
                ImgW.AdjustBrightnessAndContrast(W, Comp, Contr)
            End If
            On Error Resume Next
            ' The image turns by the measured angle plus 0.5 degree with white fill, so 1.2 from
            ' AdjustMe turns it 1.7.
            ImgW.RotateImage(W, Angle + 0.5, RGB(255, 255, 255))

            ' The rotated image is saved to Bmp.bmp and each strip is pasted at its own edge. Top
            ' and LL go at the origin, BB so its bottom meets the image bottom (L2 minus strip
            ' height), and RR so its right side meets the right edge (L1 minus strip width). The
            ' result is reloaded from bmp.bmp, the same file on Windows.
            If ChNoWhitevalue And SizeAngle Then
                ImgW.SaveImageToBmpFile(W, t & "\Bmp.bmp", ImgW.SystemEnum.windows, 0, False)


                GetWidHeight(t & "\Bmp.bmp", L1, L2)

                On Error Resume Next
                PicsOverLayer(t & "\Bmp.bmp", t & "\Top.bmp", t & "\Bmp.bmp", 0, 0, 0, 100)

                GetWidHeight(t & "\BB.bmp", C, DeG)

                On Error Resume Next
                PicsOverLayer(t & "\Bmp.bmp", t & "\BB.bmp", t & "\Bmp.bmp", 0, L2 - DeG, 0, 100)

                On Error Resume Next
                PicsOverLayer(t & "\Bmp.bmp", t & "\LL.bmp", t & "\Bmp.bmp", 0, 0, 0, 100)

                GetWidHeight(t & "\RR.bmp", C, DeG)

                On Error Resume Next
                PicsOverLayer(t & "\Bmp.bmp", t & "\RR.bmp", t & "\Bmp.bmp", L1 - C, 0, 0, 100)
                ImgW.LoadImageFromFile(t & "\bmp.bmp", W, 0)
            End If


            ' The resize to ResolWidth uses the ratio of the rotated image, read afresh from W.
            If ResolRete <> 0 Then
                ImgW.GetImageWidth(W, Chang)
                ImgW.GetImageHeight(W, Kuan)
                On Error Resume Next
                LValue = Chang / Kuan
                Chang = CInt(ResolWidth)
                On Error Resume Next
                Kuan = Chang / LValue
                On Error Resume Next
                ImgW.ResampleImage(W, Chang, Kuan, 1)

            End If
            ' Here Old thresholds at TYuzhiText, not the fixed 128 of the unrotated exits.
            If Old Then
                ImgW.threshold(W, TYuzhiText)

            End If

            If AdjustResolo Then
                ImgW.SetImageResolution(W, AdjustResolo)

            End If

            On Error Resume Next
            ' Written straight to OutFile with SaveImageToJpgFile at quality 95, with no extension
            ' check.
            ImgW.SaveImageToJpgFile(W, OutFile, 95, 1)

            ' With Old the saved JPEG is reloaded and resized, to its own size when ResolRete is 0
            ' since Chang and Kuan then come from the file. It is then thresholded again before a
            ' second save, which re-binarises the compressed pixels.
            If Old Then

                GetWidHeight(OutFile, Chang, Kuan)
                On Error Resume Next
                LValue = Chang / Kuan
                If ResolRete <> 0 Then
                    Chang = CInt(ResolWidth)
                    On Error Resume Next
                    Kuan = Chang / LValue
                End If

                ImgW.LoadImageFromFile(OutFile, W, 0)
                ImgW.ResampleImage(W, Chang, Kuan, 1)

                If Old Then
                    ImgW.threshold(W, TYuzhiText)
                End If

                If AdjustResolo Then
                    ImgW.SetImageResolution(W, AdjustResolo)

                End If

                On Error Resume Next
                ImgW.SaveImageToJpgFile(W, OutFile, 95, 1)

            End If
        Else
            ' A failed load of the source records "F" under PicsCut/Default/Adjust through
            ' SaveSetting, the per-user registry store for VB settings; nothing further is
            ' written.
            SaveSetting("PicsCut", "Default", "Adjust", "F")
        End If

    End Function
    ''' <summary>
    ''' Finds the inner edge of a dark frame on each side of Pic. A thresholded copy fitted into 485
    ''' by 437 is scanned inwards from each edge, one line at a time. The first line whose share of
    ''' near-black pixels (R, G and B at most 5) is at or below the border limit marks that edge.
    ''' Left and right use the limit as is, top and bottom 90% of it, and the box is scaled back to
    ''' Pic's pixels.
    ''' </summary>
    Public Function DetectBound(ByVal Pic As String, ByRef BlackX As Integer, ByRef BlackY As Integer, ByRef BlackW As Integer, ByRef BlackH As Integer, Optional ByVal Color As Integer = &H0, Optional ByVal Nf As String = "", Optional ByVal bj As Double = 0, Optional ByVal Banj As Double = 0.2, Optional ByVal YZ As Integer = 128) As Boolean
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        Dim CrntBlackPrnt As Double
        Dim C1 As Integer
        Dim R1 As Integer
        Dim L1 As String
        Dim Wt As Integer
        Dim Hs As Integer
        Dim Lv As Double
        Dim BlackLine As Integer
        Dim BlackValue, BlackCow As Double
        Dim HasData As Boolean
        Dim BZero As Boolean
        Dim LRatio As Double
        Dim CamBanjie As Double
        Dim FBlackX, FBlackY, FBlackW, FBlackH As Integer
        Dim FirstBlack As Boolean
        Dim NextBlackx, NextBlaky As Integer
        Dim DSr As Integer
        Dim NotInAWhite As Boolean

        ' AdjustImage may already have set the module state; these defaults apply only while it is
        ' zero.
        If BanjieValue = 0 Then
            BanjieValue = Banj
        End If

        If TYuzhiText = 0 Then
            TYuzhiText = YZ
        End If

        ' CamBanjie takes bj when given, else the border limit as it stands before the reset just
        ' below.
        If bj Then
            CamBanjie = bj
        Else
            CamBanjie = BanjieValue
        End If

        NextBlackx = 1

        ImgW.LoadImageFromFile(Pic, C1, 0)
        ImgW.GetImageWidth(C1, Wt)
        ImgW.GetImageHeight(C1, Hs)
        L1 = Wt
        ' With bj zero the shared BanjieValue becomes 0.2 for this and later calls, and the
        ' earlier border value survives only through CamBanjie. Each test accepts a line at or
        ' below either limit, so the larger one decides.
        If bj = 0 Then
            bj = 0.2
            BanjieValue = 0.2
        End If
        Lv = Wt / Hs

        If Wt > 485 Then
            Wt = 485
            Hs = Wt / Lv
        End If

        If Hs > 437 Then
            Hs = 437
            Wt = Hs * Lv
        End If

        ' LRatio scales scan positions back to Pic: a 1000 by 707 Tmp.bmp fits as 485 by 343,
        ' giving 1000 / 485 = 2.062.
        LRatio = L1 / Wt
        ImgW.ResampleToNewImage(C1, R1, Wt, Hs, 100)
        ' The dark-pixel tests below read this thresholded copy, not Pic.
        ImgW.threshold(R1, TYuzhiText)

        DSr = 0
        BZero = False

        ' Left edge: columns from 1 across the first 30% of the width (1 to 145 at Wt 485). Each
        ' column counts dark and non-dark pixels top to bottom and stops early once more than 65%
        ' are dark, leaving NextBlaky partial.
        For BlackValue = 1 To Wt * 0.3
            FirstBlack = 1
            BlackLine = 0
            NextBlaky = 0


            For BlackCow = 1 To Hs

                ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                If R <= 5 And G <= 5 And B <= 5 Then
                    BlackLine = BlackLine + 1

                    If BlackLine / Hs > 0.65 Then
                        Exit For
                    End If

                Else
                    NextBlaky = NextBlaky + 1
                End If

            Next BlackCow

            ' At Hs 343, a border column with 200 dark pixels has 0.58 and scanning moves on. The
            ' first column with 50 (0.146, at or below 0.2) becomes FBlackX.
            CrntBlackPrnt = BlackLine / Hs

            ' DSr keeps the first column more than 30% non-dark, the fallback position if no
            ' column meets the limit.
            If NextBlaky / Hs > 0.3 And DSr = 0 Then

                DSr = BlackValue

            End If

            If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                NextBlackx = CrntBlackPrnt
            End If

            If CrntBlackPrnt <= BanjieValue Or CrntBlackPrnt <= CamBanjie Then

                FBlackX = BlackValue
                Exit For
            End If

        Next

        HasData = 0

        ' BlackLine 0 means the accepted column had no dark pixel, i.e. white margin before any
        ' frame. The search reruns over the first quarter of the width, now requiring HasData, so
        ' leading white columns are passed over. The edge is then the first low column after some
        ' dark one, and here DSr also needs the non-dark share under 80%.
        If BlackLine = 0 Then
            BZero = 0
            DSr = 0
            For BlackCow = 1 To Wt / 4
                FirstBlack = 1
                BlackLine = 0
                NextBlaky = 0

                For BlackValue = 1 To Hs

                    ImgW.GetPixelColor(R1, CInt(BlackCow), CInt(BlackValue), R, G, B)

                    If R <= 5 And G <= 5 And B <= 5 Then
                        BlackLine = BlackLine + 1


                        If BlackLine / Hs > 0.65 Then
                            Exit For
                        End If


                    Else
                        NextBlaky = NextBlaky + 1
                    End If

                Next BlackValue

                CrntBlackPrnt = BlackLine / Hs


                If NextBlaky / Hs > 0.3 And NextBlaky / Hs < 0.8 And DSr = 0 Then
                    DSr = BlackCow
                End If

                If BlackLine Then
                    HasData = 1
                End If

                If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                    NextBlackx = CrntBlackPrnt

                End If


                If (CrntBlackPrnt <= BanjieValue Or CrntBlackPrnt <= CamBanjie) And HasData Then
                    FBlackX = BlackCow

                    Exit For

                End If
            Next BlackCow
            ' DSr is used only when FBlackX is still 0, meaning no pass accepted a column.
            If FBlackX = 0 Then
                FBlackX = DSr
            End If
        Else
            If FBlackX = 0 Then
                FBlackX = DSr

            End If

        End If


        ' Top edge: rows across the top 30%, counted over the full width, with the limit cut to
        ' 90%. At 0.2 a row of 485 may hold at most 87 dark pixels (0.18 * 485 = 87.3).
        DSr = 0
        For BlackCow = 1 To Hs * 0.3
            FirstBlack = 1
            BlackLine = 0
            NextBlaky = 0

            For BlackValue = 1 To Wt

                ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                If R <= 5 And G <= 5 And B <= 5 Then
                    BlackLine = BlackLine + 1

                    If BlackLine / Wt > 0.65 Then
                        Exit For
                    End If


                Else
                    NextBlaky = NextBlaky + 1
                End If

            Next BlackValue

            CrntBlackPrnt = BlackLine / Wt


            If NextBlaky / Wt > 0.3 And DSr = 0 Then
                DSr = BlackCow
            End If

            If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                NextBlackx = CrntBlackPrnt
            End If


            If CrntBlackPrnt <= BanjieValue * 0.9 Or CrntBlackPrnt <= CamBanjie * 0.9 Then
                FBlackY = BlackCow
                Exit For
            End If
        Next

        NotInAWhite = 0

        ' Same white-margin rerun as for the left edge, over the top quarter and gated by
        ' NotInAWhite.
        If BlackLine = 0 Then
            DSr = 0
            For BlackCow = 1 To Hs / 4

                FirstBlack = 1
                BlackLine = 0
                NextBlaky = 0

                For BlackValue = 1 To Wt

                    ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                    If R <= 5 And G <= 5 And B <= 5 Then
                        BlackLine = BlackLine + 1

                        If BlackLine / Wt > 0.65 Then
                            Exit For
                        End If

                    Else
                        NextBlaky = NextBlaky + 1
                    End If

                Next BlackValue

                CrntBlackPrnt = BlackLine / Wt
                If NextBlaky / Wt > 0.3 And NextBlaky / Wt < 0.8 And DSr = 0 Then
                    DSr = BlackCow
                End If

                If BlackLine Then
                    NotInAWhite = 1
                End If

                If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                    NextBlackx = CrntBlackPrnt
                End If

                If (CrntBlackPrnt <= BanjieValue * 0.9 Or CrntBlackPrnt <= CamBanjie * 0.9) And NotInAWhite Then
                    FBlackY = BlackCow
                    Exit For
                End If

            Next BlackCow


            If FBlackY = 0 Then
                FBlackY = DSr
            End If
        Else
            If FBlackY = 0 Then
                FBlackY = DSr
            End If
        End If
        DSr = 0
        ' Bottom edge: rows from the last one up to 70% of the height. FBlackH is a row index, the
        ' frame's bottom.
        For BlackValue = Hs To Hs * 0.7 Step -1

            FirstBlack = 1
            BlackLine = 0
            NextBlaky = 0

            For BlackCow = 1 To Wt

                ImgW.GetPixelColor(R1, CInt(BlackCow), CInt(BlackValue), R, G, B)

                If R <= 5 And G <= 5 And B <= 5 Then
                    BlackLine = BlackLine + 1

                    If BlackLine / Wt > 0.65 Then
                        Exit For
                    End If


                Else
                    NextBlaky = NextBlaky + 1
                End If

            Next BlackCow

            CrntBlackPrnt = BlackLine / Wt

            If NextBlaky / Wt > 0.3 And DSr = 0 Then
                DSr = BlackValue
            End If

            If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                NextBlackx = CrntBlackPrnt
            End If

            If CrntBlackPrnt <= BanjieValue * 0.9 Or CrntBlackPrnt <= CamBanjie * 0.9 Then
                FBlackH = BlackValue
                Exit For

            End If
        Next


        ' White-margin rerun for the bottom, over the same bottom 30% band as the first pass and
        ' gated by BZero.
        If BlackLine = 0 Then
            BZero = False
            DSr = 0
            For BlackCow = Hs To Hs * 0.7 Step -1
                FirstBlack = 1
                BlackLine = 0
                NextBlaky = 0

                For BlackValue = 1 To Wt

                    ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                    If R <= 5 And G <= 5 And B <= 5 Then
                        BlackLine = BlackLine + 1

                        If BlackLine / Wt > 0.65 Then
                            Exit For
                        End If

                    Else
                        NextBlaky = NextBlaky + 1
                    End If

                Next BlackValue

                CrntBlackPrnt = BlackLine / Wt

                If NextBlaky / Wt > 0.3 And NextBlaky / Wt < 0.8 And DSr = 0 Then
                    DSr = BlackCow
                End If

                If BlackLine Then
                    BZero = True
                End If

                If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                    NextBlackx = CrntBlackPrnt
                End If

                If (CrntBlackPrnt <= BanjieValue * 0.9 Or CrntBlackPrnt <= CamBanjie * 0.9) And BZero Then

                    FBlackH = BlackCow

                    Exit For
                End If

            Next BlackCow

            If FBlackH = 0 Then
                FBlackH = DSr

            End If
        Else
            If FBlackH = 0 Then
                FBlackH = DSr

            End If
        End If

        DSr = 0
        ' Right edge: columns from the last one back to 70% of the width, with the full limit as
        ' on the left. FBlackW is a column index.
        For BlackValue = Wt To Wt * 0.7 Step -1

            FirstBlack = 1
            BlackLine = 0
            NextBlaky = 0

            For BlackCow = 1 To Hs

                ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                If R <= 5 And G <= 5 And B <= 5 Then
                    BlackLine = BlackLine + 1

                    If BlackLine / Hs > 0.65 Then
                        Exit For
                    End If

                Else
                    NextBlaky = NextBlaky + 1
                End If

            Next BlackCow

            CrntBlackPrnt = BlackLine / Hs

            If NextBlaky / Hs > 0.3 And DSr = 0 Then
                DSr = BlackValue
            End If

            If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                NextBlackx = CrntBlackPrnt
            End If

            If CrntBlackPrnt <= BanjieValue Or CrntBlackPrnt <= CamBanjie Then

                FBlackW = BlackValue


                Exit For

            End If

        Next

        BZero = False

        ' The white-margin rerun on the right searches back to half the width, a wider band than
        ' its first pass.
        If BlackLine = 0 Then

            DSr = 0
            For BlackValue = Wt To Wt / 2 Step -1

                FirstBlack = 1
                BlackLine = 0
                NextBlaky = 0
                For BlackCow = 1 To Hs

                    ImgW.GetPixelColor(R1, CInt(BlackValue), CInt(BlackCow), R, G, B)

                    If R <= 5 And G <= 5 And B <= 5 Then
                        BlackLine = BlackLine + 1

                        If BlackLine / Hs > 0.65 Then
                            Exit For
                        End If

                    Else
                        NextBlaky = NextBlaky + 1
                    End If

                Next BlackCow

                CrntBlackPrnt = BlackLine / Hs

                If NextBlaky / Hs > 0.3 And NextBlaky / Hs < 0.8 And DSr = 0 Then
                    DSr = BlackValue
                End If

                If BlackLine Then
                    BZero = True
                End If

                If NextBlackx > CrntBlackPrnt And CrntBlackPrnt <> 0 Then
                    NextBlackx = CrntBlackPrnt
                End If

                If (CrntBlackPrnt <= BanjieValue Or CrntBlackPrnt <= CamBanjie) And BZero Then

                    FBlackW = BlackValue


                    Exit For

                End If

            Next

            If FBlackW = 0 Then
                FBlackW = DSr

            End If
        Else
            If FBlackW = 0 Then
                FBlackW = DSr

            End If
        End If

        ' FBlackX 10 and FBlackW 470 with LRatio 2.062 give BlackX 21 and BlackW 948 (460 * 1000 /
        ' 485 = 948.45, rounded). A side that found nothing stays 0, giving a width or height of
        ' zero or less, which AdjustImage rejects.
        BlackX = FBlackX * LRatio
        BlackY = FBlackY * LRatio
        BlackW = (FBlackW - FBlackX) * LRatio
        BlackH = (FBlackH - FBlackY) * LRatio


        DetectBound = True

    End Function
    ''' <summary>
    ''' Loads sFile into Img for the caller, thresholds it, saves it as bmp.bmp in the working folder
    ''' t, and looks for the rightmost pixel with R, G and B at most 32, down to 10% of the width.
    ''' Returns True and sets MyWd when one is found, and bmp.bmp is then cut to a 400 px band left
    ''' of it, on which AdjustImage measures the angle. Returns False when loading fails or nothing
    ''' dark is found, and MyWd then keeps its earlier value.
    ''' </summary>
    Private Function GetRect(ByVal sFile As String, ByRef Img As Integer, ByVal t As String) As Boolean
        Dim NotCare As String
        Dim Ret As Integer

        Dim jPos As Integer
        Dim lPos As Integer
        Dim mCol As Integer
        Dim FW As Integer
        Dim FH As Integer
        Dim X, Y As Integer
        Dim TGy, TWyh As Integer

        Dim R, G, B As Byte
        Dim R1, G1, B1 As Byte
        Dim L As Integer
        NotCare = sFile
        ' L is loaded only to read FW and FH. Img, the caller's handle, is loaded separately and
        ' is what gets thresholded and scanned.
        ImgW.LoadImageFromFile(sFile, L, 0)
        ImgW.GetImageWidth(L, FW)
        ImgW.GetImageHeight(L, FH)
        Ret = ImgW.LoadImageFromFile(NotCare, Img, 0)

        If Ret <> ImgW.IwStatus.mOK Then
            Exit Function
        End If

100:
        On Error Resume Next
        'Function 得到指定坐标处的颜色值
        ImgW.GetPixelColor(Img, CInt(FW * 0.01), CInt(FH * 0.99), R, G, B)

        'Function 得到指定坐标处的颜色值
        On Error Resume Next

        ImgW.GetPixelColor(Img, CInt(FW * 0.01), CInt(FH * 0.99), R1, G1, B1)

        mCol = RGB(B, G, R)

        If ChNoWhitevalue = 0 Then
            mCol = 16777215

        End If

        ' Thresholded with the shared TYuzhiText. The saved bmp.bmp is what AdjustImage later
        ' loads for AdjustMe.
        ImgW.threshold(Img, TYuzhiText)

        ImgW.SaveImageToBmpFile(Img, t & "\bmp.bmp", ImgW.SystemEnum.windows, 1, True)


        ' Columns go right to left and each column bottom to top, so the first hit is the
        ' rightmost dark pixel, the lowest in its column. Columns left of 10% of the width are
        ' never checked.
        For X = FW - 1 To FW * 0.1 Step -1

            For Y = FH - 1 To 1 Step -1

                'Function 得到指定坐标处的颜色值
                ImgW.GetPixelColor(Img, X, Y, R, G, B)

                If R <= 32 And G <= 32 And B <= 32 Then
                    jPos = X

                    ' FW 1000 and a hit at column 980 give MyWd 20.
                    MyWd = FW - jPos

                    ' The band starts 400 px left of the hit but never left of 10% of the width. A
                    ' hit at 980 gives 580, and a hit at 150 in a 1000-wide image gives 100.
                    lPos = jPos - 400

                    If lPos < FW * 0.1 Then
                        lPos = FW * 0.1
                    End If

                    ' A hit within 3 px of that floor moves the start to one pixel left of it: a
                    ' hit at 102 with floor 100 gives 101.
                    If jPos - lPos < 3 Then
                        lPos = jPos - 1
                    End If

                    TGy = Y - 200
                    If TGy < FH * 0.1 Then
                        TGy = FH * 0.1
                    End If
                    TWyh = TGy + 400

                    If TWyh > FH * 0.9 Then
                        TWyh = FH * 0.9
                        TGy = TWyh - 400
                    End If
                    On Error Resume Next

                    ' The band handed to DrawPicZone spans 400 px from lPos and the middle 80% of
                    ' the height, written over bmp.bmp in place.
                    DrawPicZone(t & "\bmp.bmp", t & "\bmp.bmp", lPos, FH * 0.1, 400, FH * 0.8, 80)

                    GetRect = True

                    Exit Function
                End If

                ' DoEvents runs once per pixel checked, processing pending window messages during
                ' the long scan.
                My.Application.DoEvents()
            Next
        Next
    End Function
    Private Sub RemoveHand(ByVal Pic As String)
    End Sub

End Module
