Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports WelroRa
Imports Xunit

''' <summary>
''' The helper modules as the batch engine calls them: page straightening, frame detection, white
''' margin cropping, TIFF pages, text files in a charset and ending processes by name.
''' </summary>
Public Class ImageTests
    Inherits Scratch

    ''' <summary>
    ''' Saves as PNG a 1240x1754 white page with a 12 px dark frame inset 120 px (if Frame) and dark
    ''' text bars every 60 px (if Text), turned Deg degrees clockwise.
    ''' </summary>
    Private Function DrawPage(ByVal Name As String, ByVal Deg As Single, Optional ByVal Frame As Boolean = True, Optional ByVal Text As Boolean = True) As String
        Const W = 1240, H = 1754
        Using B As New Bitmap(W, H), G = Graphics.FromImage(B)
            G.Clear(Color.White)
            G.TranslateTransform(W / 2.0F, H / 2.0F) : G.RotateTransform(Deg) : G.TranslateTransform(-W / 2.0F, -H / 2.0F)
            Using P As New Pen(Color.FromArgb(20, 20, 20), 12)
                If Frame Then G.DrawRectangle(P, 120, 120, W - 240, H - 240)
            End Using
            If Not Text Then Return Save(B, Name)
            Dim Rnd As New Random(7)
            For Y = 220 To H - 260 Step 60
                Dim X = 200
                While X < W - 300
                    Dim Ww = Rnd.Next(40, 140)
                    G.FillRectangle(New SolidBrush(Color.FromArgb(30, 30, 30)), X, Y, Ww, 20)
                    X += Ww + 25
                End While
            Next
            Return Save(B, Name)
        End Using
    End Function

    Private Function Save(ByVal B As Bitmap, ByVal Name As String) As String
        Dim P = Path.Combine(Dir, Name)
        Using Fs As New FileStream(P, FileMode.Create)
            B.Save(Fs, ImageFormat.Png)
        End Using
        Return P
    End Function

    ''' <summary>AdjustMe on the page at P reduced to 309 wide, as AdjustImage's preview copy.</summary>
    Private Shared Function Skew(ByVal P As String, ByRef Found As Boolean) As Double
        Dim H, S, W0, H0 As Integer
        ImgW.LoadImageFromFile(P, H, 0)
        ImgW.GetImageWidth(H, W0) : ImgW.GetImageHeight(H, H0)
        ImgW.ResampleToNewImage(H, S, 309, CInt(309 * H0 / W0), 100)
        Return AdjustMe(S, Found, True, 5, 0.8)
    End Function

    <Fact>
    Public Sub AdjustImage_CropsToFrameAndLevels()
        DrawPage("page3.png", 3)
        Dim W = Dir.Replace("/"c, "\"c)
        AdjustImage(String.Join(vbTab, {W & "\page3.png", W & "\out.jpg", W, "128", "20", "5", "80", "0", "0", "300", "1240", "0", "1", "0", "0", "0", "0", "0", "0"}))
        Dim Out = Path.Combine(Dir, "out.jpg")
        Using Fs = File.OpenRead(Out), Img = Image.FromStream(Fs)
            Assert.InRange(Img.Width, 1152 - 25, 1152 + 25)
            Assert.InRange(Img.Height, 1620 - 25, 1620 + 25)
        End Using
        Dim Found As Boolean
        Assert.InRange(Skew(Out, Found), -1, 1)
        ' The angle is measured on the 400 px band that GetRect cuts in the working folder.
        Using Fs = File.OpenRead(Path.Combine(Dir, "bmp.bmp")), Img = Image.FromStream(Fs)
            Assert.Equal(400, Img.Width)
        End Using
    End Sub

    ''' <summary>
    ''' ResolRete resizes to ResolWidth also a page that is not turned: a white page, on which
    ''' GetRect finds no dark pixel, and a blank framed page, on which AdjustMe finds no angle.
    ''' </summary>
    <Fact>
    Public Sub AdjustImage_ResizesPagesItDoesNotTurn()
        DrawPage("white.png", 0, False, False)
        DrawPage("frame.png", 0, True, False)
        Dim W = Dir.Replace("/"c, "\"c)
        For Each Pg In {"white", "frame"}
            AdjustImage(String.Join(vbTab, {W & "\" & Pg & ".png", W & "\" & Pg & ".jpg", W, "128", "20", "5", "80", "0", "0", "300", "620", "0", "1", "0", "0", "0", "0", "0", "1"}))
            Using Fs = File.OpenRead(Path.Combine(Dir, Pg & ".jpg")), Img = Image.FromStream(Fs)
                Assert.Equal(620, Img.Width)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub DetectBound_FindsPageOnBlackBed()
        Using Fs = File.OpenRead(DrawPage("page0.png", 0)), Pg = Image.FromStream(Fs), B As New Bitmap(1240, 1754), G = Graphics.FromImage(B)
            G.Clear(Color.Black)
            G.DrawImage(Pg, 60, 60, 1120, 1634)
            Dim X, Y, W, H As Integer
            Assert.True(DetectBound(Save(B, "scan.png"), X, Y, W, H, 0, "", 0, 0.2, 128))
            Dim Got = {X, Y, W, H}, Want = {60, 60, 1116, 1629}
            For i = 0 To 3
                Assert.InRange(Got(i), Want(i) - 8, Want(i) + 8)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CutImageWhitePart_CropsToContentWithMargin()
        Using B As New Bitmap(800, 600), G = Graphics.FromImage(B)
            G.Clear(Color.White)
            G.FillRectangle(Brushes.Black, 200, 150, 300, 250)
            Dim R As Bitmap = CutImageWhitePart(Save(B, "cut.png"), 5)
            ' 299 px content width at 5% gives a 15 px white margin on every side.
            Assert.Equal({329, 279}, {R.Width, R.Height})
            Assert.Equal(Color.White.ToArgb(), R.GetPixel(14, 14).ToArgb())
            Assert.Equal(Color.Black.ToArgb(), R.GetPixel(15, 15).ToArgb())
            Assert.Equal(Color.Black.ToArgb(), R.GetPixel(313, 263).ToArgb())
        End Using
    End Sub

    ''' <summary>
    ''' Writes an uncompressed RGB TIFF of Count 40x30 pages by hand (libgdiplus cannot write
    ''' multi-page TIFFs); page i is white with a black square at 5 + 10 * i, 5.
    ''' </summary>
    Private Function MakeTiff(ByVal Count As Integer) As String
        Const W = 40, H = 30
        Dim P = Path.Combine(Dir, "scan.tif")
        Using Fs As New FileStream(P, FileMode.Create), Wr As New BinaryWriter(Fs)
            Wr.Write(New Byte() {&H49, &H49, 42, 0}) : Wr.Write(0UI)
            Dim Prev As Long = 4
            For i = 0 To Count - 1
                Dim Data = Fs.Position
                For Y = 0 To H - 1
                    For X = 0 To W - 1
                        Dim Dark = X >= 5 + 10 * i AndAlso X < 15 + 10 * i AndAlso Y >= 5 AndAlso Y < 15
                        Wr.Write(If(Dark, New Byte() {0, 0, 0}, New Byte() {255, 255, 255}))
                    Next
                Next
                Dim Bps = Fs.Position
                Wr.Write(New UShort() {8, 8, 8}.SelectMany(AddressOf BitConverter.GetBytes).ToArray())
                Dim Ifd = Fs.Position
                Fs.Position = Prev : Wr.Write(CUInt(Ifd)) : Fs.Position = Ifd
                Dim Tags = {({256, 3, 1, W}), ({257, 3, 1, H}), ({258, 3, 3, CInt(Bps)}), ({259, 3, 1, 1}), ({262, 3, 1, 2}),
                            ({273, 4, 1, CInt(Data)}), ({277, 3, 1, 3}), ({278, 3, 1, H}), ({279, 4, 1, W * H * 3})}
                Wr.Write(CUShort(Tags.Length))
                For Each T In Tags
                    Wr.Write(CUShort(T(0))) : Wr.Write(CUShort(T(1))) : Wr.Write(CUInt(T(2)))
                    If T(1) = 3 AndAlso T(2) = 1 Then Wr.Write(CUShort(T(3))) : Wr.Write(CUShort(0)) Else Wr.Write(CUInt(T(3)))
                Next
                Prev = Fs.Position : Wr.Write(0UI)
            Next
        End Using
        Return P
    End Function

    <Fact>
    Public Sub GetTiffPages_CountsPages()
        Assert.Equal(3, GetTiffPages(MakeTiff(3)))
    End Sub

    <Fact>
    Public Sub SaveImgsToMultPageTiff_SavesFirstPageAndSaysWhetherItWrote()
        Dim Img As Bitmap = Nothing, Save = True, Out = Path.Combine(Dir, "multi.tif")
        Assert.True(SaveImgsToMultPageTiff(Img, MakeTiff(1), Out, Save))
        Img.Dispose()
        Assert.False(Save)
        Assert.Equal(1, GetTiffPages(Out))
        ' A folder that does not exist: nothing is written, and the result says so.
        Img = Nothing : Save = True
        Assert.False(SaveImgsToMultPageTiff(Img, Path.Combine(Dir, "scan.tif"), Path.Combine(Dir, "none", "multi.tif"), Save))
        Img.Dispose()
    End Sub

    <Fact>
    Public Sub writeToFile_WritesTextWithCharsetMark()
        Dim P = Path.Combine(Dir, "t.txt")
        writeToFile(P, "页A", "utf-8")
        Assert.Equal(New Byte() {&HEF, &HBB, &HBF, &HE9, &HA1, &HB5, &H41}, File.ReadAllBytes(P))
        writeToFile(P, "页A", "unicode")
        Assert.Equal(New Byte() {&HFF, &HFE, &H75, &H98, &H41, 0}, File.ReadAllBytes(P))
    End Sub

    <Fact>
    Public Sub EndProcessProc_EndsProcessesOfThatName()
        Dim Name = "wrsleep" & New Random().Next(1000, 9999)
        Dim Exe = Path.Combine(Dir, Name)
        File.Copy("/bin/sleep", Exe)
        Process.Start("chmod", "+x " & Exe).WaitForExit()
        Dim Procs = {Process.Start(Exe, "60"), Process.Start(Exe, "60")}
        Try
            Threading.Thread.Sleep(300)
            EndProcessProc(Name & ".exe")
            For Each P In Procs
                Assert.True(P.WaitForExit(5000))
            Next
        Finally
            For Each P In Procs.Where(Function(x) Not x.HasExited)
                P.Kill()
            Next
        End Try
    End Sub
End Class
