' Splits multi-page TIFF files into single-page 1-bit TIFFs, counts TIFF pages, builds multi-page
' TIFFs through GDI+ or through an external helper, and writes text through an ADODB stream.
' SplitTiff loads each page and passes it through cvt to get a 1-bit image. It then saves that
' image with CCITT Group 4 compression, using the encoder found by GetTiffCodec.
' SaveImgsToMultPageTiff is called first with Save set to True to start the file, then again on
' the same Bitmap to append pages. SaveToMulTiff keeps a static writer across calls, collecting
' paths into Ops.txt until a run call starts SavePicsToTiff.exe and waits for it.
Imports System.Drawing.Imaging
Imports System.IO

Module TiffOp
    ''' <summary>
    ''' Starting value for the encoder counter. GetTiffCodec adds one per encoder it examines.
    ''' Passed by reference from SaveImgsToMultPageTiff, this field keeps those increments between
    ''' calls, while SplitTiff works on a copy.
    ''' </summary>
    Dim who As Integer = -1

    Public Function SplitTiffToOne(ByRef TiffFile() As String, ByVal OutPath As String)
        Call SplitTiff(TiffFile, who, OutPath)
    End Function

    ''' <summary>
    ''' Opens the file only to read its page count and disposes it at once, so the file isn't left
    ''' locked.
    ''' </summary>
    Public Function GetTiffPages(ByVal TiffFile As String) As Integer
        Dim img As Image
        img = System.Drawing.Bitmap.FromFile(Path.GetFullPath(TiffFile))
        GetTiffPages = img.GetFrameCount(FrameDimension.Page)
        img.Dispose()
        img = Nothing
    End Function

    Private Sub SplitTiff(ByVal tifFiles() As String, ByVal WHo As Integer, ByVal OutPath As String)
        Using eps = New EncoderParameters(1)
            Dim ici As ImageCodecInfo = GetTiffCodec(WHo)
            ' CCITT Group 4 applies to 1-bit images, which is why every page goes through cvt
            ' before saving.
            eps.Param(0) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionCCITT4))
            Dim fileTitle As String
            Dim ndx As Integer
            Dim img As Image
            Dim folder As String
            Dim tif As String
            Dim bmp As Bitmap

            For Each tif In tifFiles
                folder = OutPath
                fileTitle = Path.GetFileNameWithoutExtension(tif)
                img = Image.FromFile(Path.GetFullPath(tif))
                For ndx = 0 To img.GetFrameCount(FrameDimension.Page) - 1
                    '第几张
                    img.SelectActiveFrame(FrameDimension.Page, ndx)
                    ' Copying the active frame into a new Bitmap gives cvt a single-page image;
                    ' the copy is disposed as soon as cvt has built its result.
                    Using page As New Bitmap(img)
                        bmp = cvt(page)
                    End Using
                    ' Pages are numbered from zero, e.g. scan.tif with 3 pages gives scan_0.tif to
                    ' scan_2.tif in OutPath.
                    bmp.Save(Path.GetFullPath(String.Format("{0}\{1}_{2}.tif", folder, fileTitle, ndx)), ici, eps)
                    bmp.Dispose()
                Next

                ' The source is disposed only after all its pages are written, since
                ' SelectActiveFrame needs it open.
                img.Dispose()
            Next

        End Using
    End Sub

    ''' <summary>
    ''' Img and Save are passed by reference: a missing Img is loaded from ImgFile and handed back,
    ''' and Save is cleared after the first save so the caller's next call appends.
    ''' </summary>
    Function SaveImgsToMultPageTiff(ByRef Img As Bitmap, ByVal ImgFile As String, ByVal OutFile As String, Optional ByRef Save As Boolean = False) As Boolean
        Dim eps As EncoderParameters
        eps = New EncoderParameters(1)
        ' The first save opens a multi-page TIFF; each later call adds Img's active frame as a page.
        eps.Param(0) = New EncoderParameter(Encoder.SaveFlag, CLng(If(Save, EncoderValue.MultiFrame, EncoderValue.FrameDimensionPage)))
        If Img Is Nothing Then
            Img = New Bitmap(ImgFile)
        End If
        If Save Then
            Dim GetFileSave As Integer
            ' Error 61 is disk full; the box names the drive from OutFile's first letter and lets
            ' the user retry or cancel, while any other error leaves the loop at once. Each pass
            ' through On Error Resume Next resets Err, so a retry that succeeds leaves it at zero.
            Do
                On Error Resume Next
                Img.Save(OutFile, GetTiffCodec(who), eps)
                If Err.Number = 61 Then
                    GetFileSave = MsgBox(Left(OutFile, 1) & "盘空间不足，请释放空间后重试保存！", MsgBoxStyle.Critical + MsgBoxStyle.RetryCancel, "消息")
                Else
                    Exit Do
                End If
            Loop While GetFileSave = MsgBoxResult.Retry
            ' True only when the file was written; a failed or cancelled save leaves Err set.
            SaveImgsToMultPageTiff = (Err.Number = 0)
            Save = False
            Exit Function
        End If
        ' SaveAdd has to be made on the same Bitmap that began the file.
        Img.SaveAdd(eps)
        SaveImgsToMultPageTiff = True
    End Function
    ''' <summary>
    ''' Writes str to FileUrlDst in the BCode character set: Type 2 is text mode, Mode 3 is
    ''' read/write, and SaveToFile option 2 overwrites an existing file. No return value is set.
    ''' </summary>
    Function writeToFile(ByVal FileUrlDst As String, ByVal str As String, ByVal BCode As String) As String

        Dim oStm As Object = CreateObject("Adodb.Stream")
        With oStm
            .Type = 2
            .Mode = 3
            .Charset = BCode
            .Open()
            .WriteText(str)
            .SaveToFile(FileUrlDst, 2)
            .Flush()
            .close()
        End With
        oStm = Nothing
    End Function
    ''' <summary>
    ''' Works over several calls. The first collect call (FirstPrint True) writes the target path
    ''' and GetTiffPage to Ops.txt in Strdir, later calls add one NewPics path each, and they return
    ''' 0. A call with GetTiffPages "1" or CloseAndRun True closes the list, runs SavePicsToTiff.exe
    ''' from AppPath, waits, and resets FirstPrint for the next batch.
    ''' </summary>
    Function SaveToMulTiff(ByVal SaveOrExistTiffFile As String, Optional ByRef FirstPrint As Boolean = True, Optional ByVal GetTiffPage As String = "", Optional ByVal Strdir As String = "", Optional ByVal GetTiffPages As String = "0", Optional ByVal NewPics As String = "", Optional ByVal CloseAndRun As Boolean = False) As Long
        Dim FileNum As Integer
        ' Static so the same writer stays open between the collect calls and the final run call.
        Static MPFile As StreamWriter
        Dim FilePath As String, FileName As String
        Dim fx As Integer

        If CloseAndRun = False Then
            If FirstPrint = True Then
                FileNum = FreeFile()
                MPFile = New StreamWriter(Strdir + "\Ops.txt", False, System.Text.Encoding.Unicode)

                Dim sf As Object
                fx = InStrRev(SaveOrExistTiffFile, "\")
                FilePath = Left(SaveOrExistTiffFile, fx)
                FileName = Mid(SaveOrExistTiffFile, fx + 1)
                sf = ShortPath(Replace(FilePath, "\\", "\")) + FileName
                ' When sf comes out empty, a copy of BasePdf.dll is placed at the target path. sf
                ' is taken from ShortPath of that full path while the copy exists, and the copy is
                ' then deleted.
                If sf = "" Then
                    On Error Resume Next
                    FileCopy(AppPath & "\BasePdf.dll", Replace(SaveOrExistTiffFile, "\\", "\"))
                    sf = ShortPath(Replace(SaveOrExistTiffFile, "\\", "\"))
                    On Error Resume Next
                    Kill(SaveOrExistTiffFile)
                End If
                MPFile.WriteLine(sf)
                MPFile.WriteLine(GetTiffPage)
                FirstPrint = False
            End If

            If NewPics <> "" And GetTiffPages <> "1" Then
                MPFile.WriteLine(ShortPath(Replace(NewPics, "\\", "\")))
            End If
            ' Only a GetTiffPages value of "1" falls through to the run phase here; any other
            ' value ends the call with a return of 0.
            If GetTiffPages = "1" Then
            Else
                Exit Function
            End If
        End If
        MPFile.Flush()
        MPFile.Close()
        MPFile.Dispose()
        MPFile = Nothing

        On Error Resume Next
        FileCopy(AppPath & "\SavePicsToTiff.dll", AppPath & "\SavePicsToTiff.exe")

        FirstPrint = True
        Dim ShellReturn As Object
        ShellReturn = ShellExecute(0&, "open", "SavePicsToTiff.exe", "", AppPath, 0)
        Dim Ldx As Object
        Dim TempFile As String
        fx = InStrRev(SaveOrExistTiffFile, "\")
        ' TempFile rebuilds SaveOrExistTiffFile unchanged, so the wait loop watches the output
        ' file itself.
        TempFile = Left(SaveOrExistTiffFile, fx) + Mid(SaveOrExistTiffFile, fx + 1)
        Ldx = 0
        Dim IsRun As Boolean
        ' With GetTiffPages "1", each pass waits 600 ms and calls EndProcessProc. Otherwise the
        ' output size is sampled 200 ms apart: growth, e.g. 10 KB then 14 KB, keeps waiting, while
        ' no change calls EndProcessProc. The loop repeats while CheckApplicationIsRunMe reports
        ' the helper running, and DoEvents keeps the UI responsive.
        Do
            If GetTiffPages = "1" Then
                System.Threading.Thread.Sleep(600)
                EndProcessProc("SavePicsToTiff.exe")
            Else
                On Error Resume Next
                Ldx = FileLen(TempFile)
                System.Threading.Thread.Sleep(200)
                On Error Resume Next
                If Ldx < FileLen(TempFile) Then
                    Ldx = FileLen(TempFile)
                Else
                    EndProcessProc("SavePicsToTiff.exe")
                End If
            End If
            IsRun = CheckApplicationIsRunMe("SavePicsToTiff.exe", False, False)
            My.Application.DoEvents()
        Loop While IsRun = True
        On Error Resume Next
        Kill(AppPath & "\SavePicsToTiff.exe")
        Dim spr As StreamReader
        ' The result is the first line of Ops.txt in AppPath read through Val, so "12" gives 12
        ' and a non-numeric line gives 0.
        If GetTiffPages = "1" Then
            spr = New StreamReader(AppPath + "\Ops.txt")
            Dim TmpStr As String
            TmpStr = spr.ReadLine()
            TmpStr = Val(TmpStr)
            SaveToMulTiff = CLng(TmpStr)
            spr.Close()
            spr.Dispose()
            spr = Nothing
        End If

        On Error Resume Next
        Kill(AppPath & "\Ops.txt")
    End Function

    ''' <summary>
    ''' Thresholds any bitmap into a new 1-bit bitmap: the image is brought to 32bpp ARGB, its bytes
    ''' are copied out, and each row is packed eight pixels per byte, most significant bit first.
    ''' </summary>
    Private Function cvt(ByVal oriBmp As Bitmap) As Bitmap
        Dim bmp As Bitmap = Nothing
        If oriBmp.PixelFormat <> PixelFormat.Format32bppArgb Then
            bmp = New Bitmap(oriBmp.Width, oriBmp.Height, PixelFormat.Format32bppArgb)
            ' Matching the resolution keeps DrawImageUnscaled from resizing the drawing, so pixels
            ' map one to one.
            bmp.SetResolution(oriBmp.HorizontalResolution, oriBmp.VerticalResolution)
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.DrawImageUnscaled(oriBmp, 0, 0)
        Else
            bmp = oriBmp
        End If
        Dim oribmpData As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.[ReadOnly], PixelFormat.Format32bppArgb)
        Dim byteLenth As Integer = oribmpData.Stride * oribmpData.Height
        Dim rgbaByte(byteLenth - 1) As Byte
        System.Runtime.InteropServices.Marshal.Copy(oribmpData.Scan0, rgbaByte, 0, byteLenth)
        bmp.UnlockBits(oribmpData)

        Dim black As Bitmap
        black = New Bitmap(bmp.Width, bmp.Height, PixelFormat.Format1bppIndexed)
        Dim bmpData As BitmapData = black.LockBits(New Rectangle(0, 0, black.Width, black.Height), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed)
        byteLenth = bmpData.Stride * bmpData.Height
        Dim resultByte(byteLenth - 1) As Byte
        Dim k As Integer = 0
        Dim i As Integer = 0
        Dim sum As Integer = 0
        Dim b As Byte = 0
        Dim bval As Integer = 128
        Dim height As Integer = bmp.Height
        Dim width As Integer = bmp.Width
        For h As Integer = 0 To height - 1
            ' Each row restarts at its stride offset in both buffers, so padding bytes at a row's
            ' end stay zero.
            k = h * oribmpData.Stride
            i = h * bmpData.Stride
            b = 0
            bval = 128
            For w As Integer = 0 To width - 1
                ' Sums the blue, green and red bytes of each 4-byte pixel (alpha is the fourth); above
                ' 500 sets the bit, e.g. 200+200+150=550 gives 1, which is white in the default 1bpp palette.
                sum = CInt(rgbaByte(k)) + CInt(rgbaByte(k + 1)) + CInt(rgbaByte(k + 2))
                If sum > 500 Then
                    b += CByte(bval)
                End If
                If bval = 1 Then
                    resultByte(i) = b
                    i += 1
                    b = 0
                    bval = 128
                Else
                    bval = bval >> 1
                End If
                k += 4
            Next
            ' A width that isn't a multiple of 8 ends in a partial byte: for width 10, pixels 8
            ' and 9 use bits 128 and 64, bval is left at 32, and that byte is stored here.
            If bval <> 128 Then
                resultByte(i) = b
            End If
        Next
        Runtime.InteropServices.Marshal.Copy(resultByte, 0, bmpData.Scan0, byteLenth)
        black.UnlockBits(bmpData)
        Return black
    End Function

    ''' <summary>
    ''' Returns the first encoder whose FormatDescription is "TIFF", or Nothing if there is none.
    ''' Who grows by one per encoder examined, so starting from -1 it ends at the TIFF encoder's
    ''' zero-based index, e.g. 3 when TIFF is the fourth encoder.
    ''' </summary>
    Private Function GetTiffCodec(ByRef Who As Integer) As ImageCodecInfo
        GetTiffCodec = Nothing
        For Each ice As ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders
            Who = Who + 1
            If ice.FormatDescription.Equals("TIFF") Then
                Return ice
            End If
        Next ice
    End Function
End Module
