Imports System.Net
Imports System.Drawing.Imaging

''' <summary>
''' State and helper functions shared by the main program's forms and modules.
''' </summary>
Module ModPublic
    Const AppTitle = "DCDocBatDo"

#Region "共享状态"
    Public AppPath As String = Application.StartupPath
    ' The fallback server is read from the settings; by default it is this machine.
    Public HostIP As String = GetSetting(AppTitle, "Default", "HostIP", "127.0.0.1")
    Public NetRegMode As Boolean = GetSetting(AppTitle, "Default", "NetReg", "0") = "1"
    Public Haslogin, HasLoginOk, CloseAll, LogOutOk As Boolean
    Public LogOutOpsStr As String = ""
    Public MDTPpr As String = ""
    Public HasRegStr As String = ""
    Public HasRegHere, HasBeenCrk, HasSaved As Boolean
    Public LogRegDate As Date
    Public CurDate As Date = Now
    Public TotalPrice As Double
    Public MonPrice As Double = 288, HalfYearPrice As Double = 688, FullYearPrice As Double = 998, LongPrice As Double = 6000
    Public PubVer As Boolean
    Public PubRegDate As Date
    Public OsVerNum As Double = Environment.OSVersion.Version.Major
    Public LowVersion As Boolean = GetSetting(AppTitle, "Default", "LowVersion", "0") = "1"
    Public UseLowMode As Boolean
    Public VLD, VIPVld As Boolean
    Public MyLeftDays As Long
    Public MyTries As Boolean
    Public Abrt As Boolean
    Public BanI As Integer
    Public RegType As Integer
    Public RegDTType As Integer = Val(GetSetting(AppTitle, "Default", "RegT", "0"))
    Public CustRegType As Integer = Val(GetSetting(AppTitle, "Default", "CustRegType", "0"))
    Public UType As Integer
    Public CustomRegSum As Long
    Public FunctionList As String = ""
    Public ChangeReg As Boolean
    ' FReg clears OffLine when the offline registration file is missing.
    Public OffLine As Boolean = True
    ' FReg writes the registration string only while this is set.
    Public DspRegFlag As Boolean = True
    ' The charge program runs in this folder and leaves its answer file there.
    Public ChrgPath As String = IO.Path.GetTempPath().TrimEnd(IO.Path.DirectorySeparatorChar)
    ' Working copy of ProgramInfos.dll while its properties are written.
    Public AppPur As String = IO.Path.Combine(IO.Path.GetTempPath(), "ProgramInfos.docx")
    Public VerYear, VerMonth, VerDay As Integer
    Public WordInstall, PPTInstall, ExcelInstall As Integer
    Public OfficeVersion As String = ""
    Public ListWord, ListPPT, ListPdf, ListTxt, ListExcel, ListCAD, ListImg, ListMedia, ListComplex As String
    Public RegWordList(99), RegPPTList(99), RegPdfList(99), RegTxtList(99), RegExcelList(99), RegCADList(99), RegImgList(99), RegMediaList(99), RegComplexList(99) As Boolean
    Public DupOk As Boolean
    Public DupPath As String = ""
    Public ScreenW As Integer = Screen.PrimaryScreen.Bounds.Width
    Public ScreenH As Integer = Screen.PrimaryScreen.Bounds.Height
    Public ImgZoomRate As Double = 1
    Public ManNextDoDone As Boolean
#End Region

    ''' <summary>
    ''' Downloads Url to SavePath; True when the file came.
    ''' </summary>
    Public Function mDownloadFile(ByVal Url As String, ByVal SavePath As String) As Boolean
        Try
            Dim Req As HttpWebRequest = WebRequest.Create(Url)
            Req.Timeout = 5000
            Using Resp As WebResponse = Req.GetResponse(), Src As IO.Stream = Resp.GetResponseStream(), Dst As New IO.FileStream(SavePath, IO.FileMode.Create)
                Src.CopyTo(Dst)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moves a file, making the destination folder when it is missing.
    ''' </summary>
    Public Sub MoveFile(ByVal SrcFile As String, ByVal DstFile As String)
        My.Computer.FileSystem.MoveFile(IO.Path.GetFullPath(SrcFile), IO.Path.GetFullPath(DstFile))
    End Sub

    ''' <summary>
    ''' Whether a process of that name (with or without .exe) is running.
    ''' </summary>
    Public Function CheckApplicationIsRunMe(ByVal AppName As String, Optional ByVal KillIt As Boolean = False, Optional ByVal ShowMsg As Boolean = False) As Boolean
        Return Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(AppName)).Length > 0
    End Function

    ''' <summary>
    ''' The 8.3 form of a path, as the worker's Form1 gives it.
    ''' </summary>
    Public Function ShortPath(ByVal Path As String) As String
        Return DCDocBackDo.Form1.ShortPath(Path)
    End Function

    ''' <summary>
    ''' Opens a file with its program, as the shell does; more than 32 on success.
    ''' </summary>
    Public Function ShellExecute(ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
        If lpDirectory <> "" AndAlso Not IO.Path.IsPathRooted(lpFile) Then lpFile = IO.Path.Combine(lpDirectory, lpFile)
        Try
            Process.Start(New ProcessStartInfo(lpFile, lpParameters) With {.UseShellExecute = True, .WorkingDirectory = lpDirectory})
            Return 42
        Catch ex As Exception
            Return 2
        End Try
    End Function

    ''' <summary>
    ''' Reads an image file into memory, so that the same file can be written again at once.
    ''' </summary>
    Private Function LoadPic(ByVal PicFile As String) As Bitmap
        Using Fs As New IO.FileStream(PicFile, IO.FileMode.Open, IO.FileAccess.Read), Img As Image = Image.FromStream(Fs)
            Return New Bitmap(Img)
        End Using
    End Function

    ''' <summary>
    ''' Saves Img in the type that the file extension names; Quality is used for JPEG.
    ''' </summary>
    Private Sub SavePic(ByVal Img As Image, ByVal PicFile As String, Optional ByVal Quality As Long = 90)
        Dim Fmt As ImageFormat = ImageFormat.Bmp
        Select Case LCase(Mid(PicFile, InStrRev(PicFile, ".") + 1))
            Case "jpg", "jpeg"
                Dim Params As New EncoderParameters(1)
                Params.Param(0) = New EncoderParameter(Encoder.Quality, Quality)
                Using Fs As New IO.FileStream(PicFile, IO.FileMode.Create)
                    Img.Save(Fs, ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid), Params)
                End Using
                Exit Sub
            Case "png"
                Fmt = ImageFormat.Png
            Case "gif"
                Fmt = ImageFormat.Gif
            Case "tif", "tiff"
                Fmt = ImageFormat.Tiff
        End Select
        Using Fs As New IO.FileStream(PicFile, IO.FileMode.Create)
            Img.Save(Fs, Fmt)
        End Using
    End Sub

    Public Sub GetWidHeight(ByVal PicFile As String, ByRef W As Integer, ByRef H As Integer)
        Using Img As Bitmap = LoadPic(PicFile)
            W = Img.Width
            H = Img.Height
        End Using
    End Sub

    ''' <summary>
    ''' Saves the rectangle X, Y, W, H of SrcFile as DstFile.
    ''' </summary>
    Public Sub DrawPicZone(ByVal SrcFile As String, ByVal DstFile As String, ByVal X As Integer, ByVal Y As Integer, ByVal W As Integer, ByVal H As Integer, Optional ByVal Quality As Long = 90)
        Using Src As Bitmap = LoadPic(SrcFile), Dst As New Bitmap(W, H)
            Using G As Graphics = Graphics.FromImage(Dst)
                G.DrawImage(Src, New Rectangle(0, 0, W, H), New Rectangle(X, Y, W, H), GraphicsUnit.Pixel)
            End Using
            SavePic(Dst, DstFile, Quality)
        End Using
    End Sub

    ''' <summary>
    ''' Draws TopFile over BaseFile at X, Y with Opacity percent and saves the result as DstFile.
    ''' </summary>
    Public Sub PicsOverLayer(ByVal BaseFile As String, ByVal TopFile As String, ByVal DstFile As String, ByVal X As Integer, ByVal Y As Integer, ByVal Reserved As Integer, ByVal Opacity As Integer)
        Using Base As Bitmap = LoadPic(BaseFile), Top As Bitmap = LoadPic(TopFile), G As Graphics = Graphics.FromImage(Base)
            Dim Attr As New ImageAttributes
            Attr.SetColorMatrix(New ColorMatrix With {.Matrix33 = Opacity / 100})
            G.DrawImage(Top, New Rectangle(X, Y, Top.Width, Top.Height), 0, 0, Top.Width, Top.Height, GraphicsUnit.Pixel, Attr)
            SavePic(Base, DstFile)
        End Using
    End Sub

    ''' <summary>
    ''' Saves SrcFile as DstFile, in the type that its extension names, with Quality for JPEG.
    ''' </summary>
    Public Sub BmpToJpg(ByVal SrcFile As String, ByVal DstFile As String, ByVal Quality As Long, ByVal ParamArray Options() As Object)
        Using Img As Bitmap = LoadPic(SrcFile)
            SavePic(Img, DstFile, Quality)
        End Using
    End Sub

    ''' <summary>
    ''' Saves SrcFile zoomed to W by H as DstFile.
    ''' </summary>
    Public Sub ZoomPic(ByVal SrcFile As String, ByVal DstFile As String, ByVal W As Integer, ByVal H As Integer)
        Using Src As Bitmap = LoadPic(SrcFile), Dst As New Bitmap(Src, W, H)
            SavePic(Dst, DstFile)
        End Using
    End Sub

    ''' <summary>
    ''' Measures the skew of the page in the ImgW image Img and returns, in degrees, the turn that
    ''' ImgW.RotateImage (clockwise for positive) needs to level its dark lines; Found tells whether
    ''' one was measured. The dark pixels (grey below 128) are projected onto rows along each trial
    ''' angle from -Dotext to Dotext degrees in 0.1 degree steps, and the angle whose row profile is
    ''' sharpest (largest sum of squared steps between neighbouring rows) wins. The first try measures only the middle
    ''' RealPers share of the page (0.8 keeps the middle 80% in both directions), so mostly the text
    ''' lines; the second try measures the whole page, frame included.
    ''' </summary>
    Public Function AdjustMe(ByVal Img As Long, ByRef Found As Boolean, ByVal FirstTry As Boolean, Optional ByVal Dotext As Double = 5, Optional ByVal RealPers As Double = 0.8) As Double
        Dim W, H As Integer
        Dim R, G, B As Byte
        Found = False
        If ImgW.GetImageWidth(Img, W) <> ImgW.IwStatus.mOK Then Return 0
        ImgW.GetImageHeight(Img, H)
        ' A range of 0 or less searches 5 degrees each way; a share outside 0 to 1 means the whole page.
        If Dotext <= 0 Then Dotext = 5
        If Dotext > 45 Then Dotext = 45
        If RealPers <= 0 Or RealPers > 1 Or Not FirstTry Then RealPers = 1
        Dim X0 As Integer = W * (1 - RealPers) / 2, Y0 As Integer = H * (1 - RealPers) / 2
        Dim Xs As New List(Of Integer), Ys As New List(Of Integer)
        For Y = Y0 To H - 1 - Y0
            For X = X0 To W - 1 - X0
                ImgW.GetPixelColor(Img, X, Y, R, G, B)
                If 299 * R + 587 * G + 114 * B < 128000 Then Xs.Add(X) : Ys.Add(Y)
            Next
        Next
        ' Fewer than 50 dark pixels (a blank page) give no angle.
        If Xs.Count < 50 Then Return 0
        Dim Steps As Integer = Dotext * 10, Off As Integer = W + 1
        Dim Best, Worst, Score As Double, BestK As Integer
        Worst = Double.MaxValue
        For K = -Steps To Steps
            ' A dark pixel at X, Y lies on row Y - X * tan(angle) of a line sloping at that angle.
            ' The pixel is shared between the two nearest rows, so that the profile changes smoothly.
            Dim Tn = Math.Tan(K / 10 * Math.PI / 180), Cnt(H + 2 * Off) As Double
            For I = 0 To Xs.Count - 1
                Dim Rw = Ys(I) - Xs(I) * Tn + Off, Ri = Math.Floor(Rw)
                Cnt(Ri) += 1 - (Rw - Ri) : Cnt(Ri + 1) += Rw - Ri
            Next
            Score = 0
            For I = 1 To Cnt.Length - 1
                Score += (Cnt(I) - Cnt(I - 1)) ^ 2
            Next
            If Score > Best Then Best = Score : BestK = K
            If Score < Worst Then Worst = Score
        Next
        ' Lines sloping down to the right (positive slope, Y pointing down) need a counter-clockwise
        ' turn, so the angle found is returned negated: a page turned 3 degrees clockwise gives -3.
        ' Without a clear peak (best under 1.1 times the worst) nothing is found.
        Found = Best > Worst * 1.1
        If Found Then Return -BestK / 10
        Return 0
    End Function
End Module
