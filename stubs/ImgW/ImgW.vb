' Replaces the ImgW image library: a replacement written for this project, holding only the
' members WelroRa (AdjustAngle.vb) calls. Images are kept by integer handles (0 = none) as
' 32-bit ARGB pixel arrays; the work is done with System.Drawing. Files are read and written
' through FileStreams, so paths with "\" resolve (MONO_IOMAP=all). A handle variable passed ByRef
' to Load/Resample/Clone that already holds an image gets the new image under the same number.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Public NotInheritable Class ImgW
    Public Enum SystemEnum
        windows = 0
        os2 = 1
    End Enum

    Public Enum IwStatus
        mOK = 0
        mFileError = 1
        mBadHandle = 2
        mBadParameter = 3
        mFailed = 4
    End Enum

    Private Class Img
        Public W, H As Integer
        Public Px As Integer()
        Public Dpi As Single = 96
    End Class

    Private Shared ReadOnly Imgs As New Dictionary(Of Integer, Img)
    Private Shared NextId As Integer = 1

    Private Sub New()
    End Sub

    Private Shared Function Fix(path As String) As String
        If IO.Path.DirectorySeparatorChar = "/"c Then Return path.Replace("\"c, "/"c)
        Return path
    End Function

    ' A file to write: like on Windows, an existing file whose name differs only in case is the
    ' same file (MONO_IOMAP maps case when reading, but creates a new name when writing).
    Private Shared Function Target(path As String) As String
        Dim p = Fix(path), dir = IO.Path.GetDirectoryName(p), name = IO.Path.GetFileName(p), hit As String = Nothing
        If String.IsNullOrEmpty(dir) OrElse Not Directory.Exists(dir) Then Return p
        For Each f In Directory.GetFiles(dir)
            Dim n = IO.Path.GetFileName(f)
            If n = name Then Return p
            If hit Is Nothing AndAlso String.Equals(n, name, StringComparison.OrdinalIgnoreCase) Then hit = f
        Next
        Return If(hit, p)
    End Function

    Private Shared Function [Get](handle As Integer) As Img
        SyncLock Imgs
            Dim im As Img = Nothing
            Imgs.TryGetValue(handle, im)
            Return im
        End SyncLock
    End Function

    ' Stores im under handle (a new number unless handle already names an image); Nothing clears it.
    Private Shared Function Put(ByRef handle As Integer, im As Img) As IwStatus
        SyncLock Imgs
            If im Is Nothing Then
                Imgs.Remove(handle)
                handle = 0
                Return IwStatus.mFailed
            End If
            If handle = 0 OrElse Not Imgs.ContainsKey(handle) Then
                handle = NextId
                NextId += 1
            End If
            Imgs(handle) = im
        End SyncLock
        Return IwStatus.mOK
    End Function

    Private Shared Function FromBitmap(src As Image, dpi As Single) As Img
        Dim im As New Img With {.W = src.Width, .H = src.Height, .Dpi = dpi}
        Using b As New Bitmap(im.W, im.H, PixelFormat.Format32bppArgb)
            Using g = Graphics.FromImage(b)
                g.DrawImage(src, New Rectangle(0, 0, im.W, im.H))
            End Using
            Dim d = b.LockBits(New Rectangle(0, 0, im.W, im.H), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            ReDim im.Px(im.W * im.H - 1)
            For y = 0 To im.H - 1
                Marshal.Copy(d.Scan0 + y * d.Stride, im.Px, y * im.W, im.W)
            Next
            b.UnlockBits(d)
        End Using
        Return im
    End Function

    Private Shared Function ToBitmap(im As Img) As Bitmap
        Dim b As New Bitmap(im.W, im.H, PixelFormat.Format32bppArgb)
        Dim d = b.LockBits(New Rectangle(0, 0, im.W, im.H), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        For y = 0 To im.H - 1
            Marshal.Copy(im.Px, y * im.W, d.Scan0 + y * d.Stride, im.W)
        Next
        b.UnlockBits(d)
        b.SetResolution(im.Dpi, im.Dpi)
        Return b
    End Function

    Private Shared Function Resized(im As Img, w As Integer, h As Integer) As Img
        If w < 1 OrElse h < 1 Then Return Nothing
        Using src = ToBitmap(im), dst As New Bitmap(w, h, PixelFormat.Format32bppArgb)
            Using g = Graphics.FromImage(dst), ia As New ImageAttributes()
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                ia.SetWrapMode(WrapMode.TileFlipXY)
                g.DrawImage(src, New Rectangle(0, 0, w, h), 0, 0, im.W, im.H, GraphicsUnit.Pixel, ia)
            End Using
            Return FromBitmap(dst, im.Dpi)
        End Using
    End Function

    Public Shared Function LoadImageFromFile(path As String, ByRef handle As Integer, flag As Integer) As IwStatus
        Dim im As Img = Nothing
        Try
            Dim d = File.ReadAllBytes(Fix(path))
            Using ms As New MemoryStream(d), src = Image.FromStream(ms)
                Dim dpi = src.HorizontalResolution
                ' libgdiplus reports no resolution for a BMP: it is read from the header.
                If d.Length > 46 AndAlso d(0) = AscW("B"c) AndAlso d(1) = AscW("M"c) Then dpi = CSng(BitConverter.ToInt32(d, 38) * 0.0254)
                im = FromBitmap(src, If(dpi > 0, dpi, 96))
            End Using
        Catch
        End Try
        If Put(handle, im) <> IwStatus.mOK Then Return IwStatus.mFileError
        Return IwStatus.mOK
    End Function

    Public Shared Function GetImageWidth(handle As Integer, ByRef width As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        width = im.W
        Return IwStatus.mOK
    End Function

    Public Shared Function GetImageHeight(handle As Integer, ByRef height As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        height = im.H
        Return IwStatus.mOK
    End Function

    Public Shared Function ResampleToNewImage(handle As Integer, ByRef newHandle As Integer, width As Integer, height As Integer, quality As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Return Put(newHandle, Resized(im, width, height))
    End Function

    Public Shared Function ResampleImage(handle As Integer, width As Integer, height As Integer, mode As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Dim r = Resized(im, width, height)
        If r Is Nothing Then Return IwStatus.mBadParameter
        Return Put(handle, r)
    End Function

    Public Shared Function CloneImage(handle As Integer, ByRef newHandle As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Return Put(newHandle, New Img With {.W = im.W, .H = im.H, .Dpi = im.Dpi, .Px = CType(im.Px.Clone(), Integer())})
    End Function

    ' Turns the image clockwise by degrees about its centre; the canvas grows to hold the whole
    ' turned image and the uncovered corners take color (a VB/OLE colour, &HBBGGRR).
    Public Shared Function RotateImage(handle As Integer, degrees As Double, color As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Dim a = ((degrees Mod 360) + 360) Mod 360
        Using src = ToBitmap(im)
            If a = 0 OrElse a = 90 OrElse a = 180 OrElse a = 270 Then
                src.RotateFlip(If(a = 90, RotateFlipType.Rotate90FlipNone, If(a = 180, RotateFlipType.Rotate180FlipNone,
                               If(a = 270, RotateFlipType.Rotate270FlipNone, RotateFlipType.RotateNoneFlipNone))))
                Return Put(handle, FromBitmap(src, im.Dpi))
            End If
            Dim r = a * Math.PI / 180, c = Math.Abs(Math.Cos(r)), s = Math.Abs(Math.Sin(r))
            Dim nw = CInt(Math.Ceiling(im.W * c + im.H * s - 0.000001)), nh = CInt(Math.Ceiling(im.W * s + im.H * c - 0.000001))
            Using dst As New Bitmap(nw, nh, PixelFormat.Format32bppArgb)
                Using g = Graphics.FromImage(dst)
                    g.Clear(Drawing.Color.FromArgb(color And &HFF, (color >> 8) And &HFF, (color >> 16) And &HFF))
                    g.InterpolationMode = InterpolationMode.HighQualityBilinear
                    g.TranslateTransform(nw / 2.0F, nh / 2.0F)
                    g.RotateTransform(CSng(a))
                    g.TranslateTransform(-im.W / 2.0F, -im.H / 2.0F)
                    g.DrawImage(src, New Rectangle(0, 0, im.W, im.H))
                End Using
                Return Put(handle, FromBitmap(dst, im.Dpi))
            End Using
        End Using
    End Function

    ' Black where the grey level (0.299R + 0.587G + 0.114B) is below level, white elsewhere.
    Public Shared Function threshold(handle As Integer, level As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        For i = 0 To im.Px.Length - 1
            Dim p = im.Px(i)
            Dim grey = (299 * ((p >> 16) And &HFF) + 587 * ((p >> 8) And &HFF) + 114 * (p And &HFF)) / 1000
            im.Px(i) = If(grey < level, &HFF000000, &HFFFFFFFF)
        Next
        Return IwStatus.mOK
    End Function

    ' brightness and contrast in percent (-100 to 100): v = (v - 128) * (1 + contrast / 100) + 128
    ' + brightness * 2.55, per channel, clamped to 0..255.
    Public Shared Function AdjustBrightnessAndContrast(handle As Integer, brightness As Integer, contrast As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Dim map(255) As Integer
        For v = 0 To 255
            map(v) = Math.Max(0, Math.Min(255, CInt((v - 128) * (1 + contrast / 100.0) + 128 + brightness * 2.55)))
        Next
        For i = 0 To im.Px.Length - 1
            Dim p = im.Px(i)
            im.Px(i) = (p And &HFF000000) Or (map((p >> 16) And &HFF) << 16) Or (map((p >> 8) And &HFF) << 8) Or map(p And &HFF)
        Next
        Return IwStatus.mOK
    End Function

    Public Shared Function SetImageResolution(handle As Integer, dpi As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        If dpi <= 0 Then Return IwStatus.mBadParameter
        im.Dpi = dpi
        Return IwStatus.mOK
    End Function

    Public Shared Function GetPixelColor(handle As Integer, x As Integer, y As Integer, ByRef r As Byte, ByRef g As Byte, ByRef b As Byte) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        If x < 0 OrElse y < 0 OrElse x >= im.W OrElse y >= im.H Then Return IwStatus.mBadParameter
        Dim p = im.Px(y * im.W + x)
        r = CByte((p >> 16) And &HFF) : g = CByte((p >> 8) And &HFF) : b = CByte(p And &HFF)
        Return IwStatus.mOK
    End Function

    ' Writes a 24-bit image; the remaining arguments are accepted as the callers pass them.
    Private Shared Function Save(handle As Integer, path As String, jpeg As Boolean, quality As Integer) As IwStatus
        Dim im = [Get](handle)
        If im Is Nothing Then Return IwStatus.mBadHandle
        Try
            Using src = ToBitmap(im), b As New Bitmap(im.W, im.H, PixelFormat.Format24bppRgb), ms As New MemoryStream()
                b.SetResolution(im.Dpi, im.Dpi)
                Using g = Graphics.FromImage(b)
                    g.Clear(Color.White)
                    g.DrawImage(src, New Rectangle(0, 0, im.W, im.H))
                End Using
                If jpeg Then
                    Dim enc = ImageCodecInfo.GetImageEncoders().First(Function(e) e.FormatID = ImageFormat.Jpeg.Guid)
                    Using ps As New EncoderParameters(1)
                        ps.Param(0) = New EncoderParameter(Encoder.Quality, CLng(Math.Max(0, Math.Min(100, quality))))
                        b.Save(ms, enc, ps)
                    End Using
                Else
                    b.Save(ms, ImageFormat.Bmp)
                End If
                ' libgdiplus writes no resolution of its own: it is set in the file header here.
                Dim d = ms.ToArray(), dpi = CInt(Math.Round(im.Dpi))
                If jpeg AndAlso d.Length > 18 AndAlso d(3) = &HE0 AndAlso d(6) = AscW("J"c) Then
                    d(13) = 1 : d(14) = CByte(dpi >> 8) : d(15) = CByte(dpi And 255) : d(16) = d(14) : d(17) = d(15)
                ElseIf Not jpeg AndAlso d.Length > 46 Then
                    Dim ppm = BitConverter.GetBytes(CInt(Math.Round(im.Dpi / 0.0254)))
                    Array.Copy(ppm, 0, d, 38, 4) : Array.Copy(ppm, 0, d, 42, 4)
                End If
                File.WriteAllBytes(Target(path), d)
            End Using
            Return IwStatus.mOK
        Catch
            Return IwStatus.mFileError
        End Try
    End Function

    Public Shared Function SaveImageToBmpFile(handle As Integer, path As String, system As SystemEnum, n As Integer, flag As Boolean) As IwStatus
        Return Save(handle, path, False, 0)
    End Function

    Public Shared Function SaveImageToJpgFile(handle As Integer, path As String, quality As Integer, n As Integer) As IwStatus
        Return Save(handle, path, True, quality)
    End Function
End Class
