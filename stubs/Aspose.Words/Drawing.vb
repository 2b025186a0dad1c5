' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml (System.Drawing renders pictures). Only Office Open XML is handled: the
' legacy binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports V = DocumentFormat.OpenXml.Vml
Imports GD = System.Drawing
Imports GI = System.Drawing.Imaging

Namespace Drawing
    ' A DrawingML picture (w:drawing, inline or anchored) or a VML shape (v:shape, v:rect).
    Public Class Shape
        Inherits CompositeNode
        Friend Sub New(doc As Document, el As OpenXmlElement)
            MyBase.New(doc, el)
        End Sub

        Public Overrides ReadOnly Property NodeType As NodeType
            Get
                Return NodeType.Shape
            End Get
        End Property

        Private Function ImagePart() As ImagePart
            Dim id = If(TypeOf El Is W.Drawing, El.Descendants(Of A.Blip)().FirstOrDefault()?.Embed?.Value,
                        El.Descendants(Of V.ImageData)().FirstOrDefault()?.RelationshipId?.Value)
            Dim p As OpenXmlPart = Nothing
            If id Is Nothing OrElse Not Doc.PartOf(El).TryGetPartById(id, p) Then Return Nothing
            Return TryCast(p, ImagePart)
        End Function

        Public ReadOnly Property HasImage As Boolean
            Get
                Return ImagePart() IsNot Nothing
            End Get
        End Property

        Friend Function ImageBytes() As Byte()
            Dim ms As New MemoryStream()
            Using s = ImagePart().GetStream()
                s.CopyTo(ms)
            End Using
            Return ms.ToArray()
        End Function

        ' Size in points: the extent in EMU / 12700, or the VML style's width and height.
        Public ReadOnly Property Width As Double
            Get
                ' Width and Height are read-only in this stub; in Aspose.Words they can also be
                ' set.
                Return Size(True)
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return Size(False)
            End Get
        End Property

        Private Function Size(wide As Boolean) As Double
            Dim x = El.Descendants(Of DW.Extent)().FirstOrDefault()
            If x IsNot Nothing Then Return If(If(wide, x.Cx, x.Cy)?.Value, 0) / 12700.0
            Dim m = System.Text.RegularExpressions.Regex.Match(If(Attr("style"), ""), If(wide, "width", "height") & "\s*:\s*([\d.]+)\s*([a-z]*)")
            If Not m.Success Then Return 0
            Dim units = New Dictionary(Of String, Double) From {{"in", 72}, {"cm", 72 / 2.54}, {"mm", 72 / 25.4}, {"px", 0.75}, {"", 0.75}, {"pc", 12}}
            Dim f As Double = 1
            units.TryGetValue(m.Groups(2).Value, f)
            Return Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture) * If(f = 0, 1, f)
        End Function

        Private Function Attr(name As String) As String
            Return El.GetAttributes().Where(Function(x) x.LocalName = name).Select(Function(x) x.Value).FirstOrDefault()
        End Function

        ' Where the picture links to. Setting "" removes the link on the picture (a:hlinkClick,
        ' VML href) and any w:hyperlink around it.
        Public Property HRef As String
            Get
                Dim id = If(El.Descendants(Of A.HyperlinkOnClick)().FirstOrDefault()?.Id?.Value, El.Ancestors(Of W.Hyperlink)().FirstOrDefault()?.Id?.Value)
                If id Is Nothing Then Return If(Attr("href"), "")
                Return If(Doc.PartOf(El).HyperlinkRelationships.FirstOrDefault(Function(h) h.Id = id)?.Uri.OriginalString, "")
            End Get
            Set(value As String)
                El.Descendants(Of A.HyperlinkOnClick)().ToList().ForEach(Sub(h) h.Remove())
                If Attr("href") IsNot Nothing Then El.RemoveAttribute("href", "")
                For Each wh In El.Ancestors(Of W.Hyperlink)().ToList()
                    For Each c In wh.ChildElements.ToList()
                        c.Remove()
                        wh.InsertBeforeSelf(c)
                    Next
                    wh.Remove()
                Next
                If String.IsNullOrEmpty(value) Then Return
                If TypeOf El Is W.Drawing Then
                    Dim id = Doc.PartOf(El).AddHyperlinkRelationship(DocumentBuilder.MakeUri(value), True).Id
                    El.Descendants(Of DW.DocProperties)().FirstOrDefault()?.PrependChild(New A.HyperlinkOnClick() With {.Id = id})
                Else
                    El.SetAttribute(New OpenXmlAttribute("href", "", value))
                End If
            End Set
        End Property

        Public Function GetShapeRenderer() As Rendering.ShapeRenderer
            Return New Rendering.ShapeRenderer(Me)
        End Function
    End Class
End Namespace

Namespace Saving
    Public Enum ImageColorMode
        None = 0
        Grayscale = 1
        BlackAndWhite = 2
    End Enum

    Public Class ImageSaveOptions
        ' Png, Jpeg, Tiff, Gif or Bmp.
        Public Sub New(saveFormat As SaveFormat)
            If saveFormat < SaveFormat.Tiff Then Throw New NotSupportedException("Not an image format: " & saveFormat.ToString())
            Me.SaveFormat = saveFormat
        End Sub
        Public Property SaveFormat As SaveFormat
        Public Property ImageColorMode As ImageColorMode
        Public Property HorizontalResolution As Single = 96
        Public Property VerticalResolution As Single = 96
    End Class
End Namespace

Namespace Rendering
    ' Writes a shape's picture scaled to the shape's size at the chosen resolution.
    Public Class ShapeRenderer
        Private ReadOnly _s As Drawing.Shape
        Friend Sub New(s As Drawing.Shape)
            _s = s
        End Sub

        ' Writes through a FileStream, which Mono's IOMAP maps for paths with '\'.
        Public Sub Save(fileName As String, options As Saving.ImageSaveOptions)
            Dim dx = If(options.HorizontalResolution > 0, options.HorizontalResolution, 96.0F)
            Dim dy = If(options.VerticalResolution > 0, options.VerticalResolution, 96.0F)
            Dim ms As New MemoryStream()
            ' Only the embedded picture is drawn, stretched to the shape's size, with none of the
            ' shape's cropping or effects applied; Aspose.Words renders the shape as it appears in
            ' the document.
            Using src = GD.Image.FromStream(New MemoryStream(_s.ImageBytes()))
                Dim w = If(_s.Width > 0, CInt(System.Math.Round(_s.Width * dx / 72)), src.Width)
                Dim h = If(_s.Height > 0, CInt(System.Math.Round(_s.Height * dy / 72)), src.Height)
                Using bmp As New GD.Bitmap(System.Math.Max(w, 1), System.Math.Max(h, 1), GI.PixelFormat.Format32bppArgb)
                    bmp.SetResolution(dx, dy)
                    Using g = GD.Graphics.FromImage(bmp)
                        ' A PNG keeps a transparent background in this stub; Aspose.Words fills
                        ' the background with ImageSaveOptions.PaperColor, which is white by
                        ' default.
                        If options.SaveFormat <> SaveFormat.Png Then g.Clear(GD.Color.White)
                        g.InterpolationMode = GD.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(src, 0, 0, bmp.Width, bmp.Height)
                    End Using
                    If options.ImageColorMode <> Saving.ImageColorMode.None Then Recolor(bmp, options.ImageColorMode = Saving.ImageColorMode.BlackAndWhite)
                    Dim fmts = {GI.ImageFormat.Tiff, GI.ImageFormat.Png, GI.ImageFormat.Bmp, GI.ImageFormat.Jpeg, GI.ImageFormat.Gif}
                    bmp.Save(ms, fmts(options.SaveFormat - SaveFormat.Tiff))
                End Using
            End Using
            Dim bytes = StampDpi(ms.ToArray(), options.SaveFormat, dx, dy)
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                fs.Write(bytes, 0, bytes.Length)
            End Using
        End Sub

        ' Grey by luminance; black and white by a threshold at half brightness.
        Private Shared Sub Recolor(bmp As GD.Bitmap, blackWhite As Boolean)
            Dim data = bmp.LockBits(New GD.Rectangle(0, 0, bmp.Width, bmp.Height), GI.ImageLockMode.ReadWrite, GI.PixelFormat.Format32bppArgb)
            Dim px(System.Math.Abs(data.Stride) * bmp.Height - 1) As Byte
            Runtime.InteropServices.Marshal.Copy(data.Scan0, px, 0, px.Length)
            For i = 0 To px.Length - 4 Step 4
                Dim y = CInt(0.114 * px(i) + 0.587 * px(i + 1) + 0.299 * px(i + 2))
                If blackWhite Then y = If(y >= 128, 255, 0)
                px(i) = CByte(y) : px(i + 1) = CByte(y) : px(i + 2) = CByte(y)
            Next
            Runtime.InteropServices.Marshal.Copy(px, 0, data.Scan0, px.Length)
            bmp.UnlockBits(data)
        End Sub

        ' libgdiplus (Mono) writes no resolution into the files, so it is written here.
        Private Shared Function BE(v As Long, n As Integer) As Byte()
            Return Enumerable.Range(0, n).Select(Function(i) CByte((v >> (8 * (n - 1 - i))) And 255)).ToArray()
        End Function

        Private Shared Function StampDpi(b As Byte(), fmt As SaveFormat, dx As Single, dy As Single) As Byte()
            Dim l As New List(Of Byte)(b)
            Dim px = CLng(dx / 0.0254), py = CLng(dy / 0.0254)
            Select Case fmt
                Case SaveFormat.Png
                    Dim body = Text.Encoding.ASCII.GetBytes("pHYs").Concat(BE(px, 4)).Concat(BE(py, 4)).Concat({CByte(1)}).ToArray()
                    Dim c = &HFFFFFFFFUI
                    For Each x In body
                        c = c Xor x
                        For k = 1 To 8
                            c = If((c And 1UI) <> 0, (c >> 1) Xor &HEDB88320UI, c >> 1)
                        Next
                    Next
                    l.InsertRange(33, BE(9, 4).Concat(body).Concat(BE(Not c, 4)))
                Case SaveFormat.Jpeg
                    Dim i = Text.Encoding.ASCII.GetString(b, 0, System.Math.Min(64, b.Length)).IndexOf("JFIF" & ChrW(0))
                    If i < 0 Then Exit Select
                    l(i + 7) = 1
                    l.RemoveRange(i + 8, 4)
                    l.InsertRange(i + 8, BE(CLng(dx), 2).Concat(BE(CLng(dy), 2)))
                Case SaveFormat.Bmp
                    l.RemoveRange(38, 8)
                    l.InsertRange(38, BitConverter.GetBytes(CInt(px)).Concat(BitConverter.GetBytes(CInt(py))))
                Case SaveFormat.Tiff
                    If b(0) <> &H49 Then Exit Select ' little-endian only, as libgdiplus writes
                    Dim ifd = BitConverter.ToInt32(b, 4), n = BitConverter.ToUInt16(b, ifd)
                    Dim entries = Enumerable.Range(0, n).Select(Function(k) b.Skip(ifd + 2 + 12 * k).Take(12).ToArray()).
                        Where(Function(e) Not {282, 283, 296}.Contains(BitConverter.ToUInt16(e, 0))).ToList()
                    If l.Count Mod 2 = 1 Then l.Add(0)
                    Dim rat = l.Count
                    l.AddRange(BitConverter.GetBytes(CInt(dx)).Concat(BitConverter.GetBytes(1)).Concat(BitConverter.GetBytes(CInt(dy))).Concat(BitConverter.GetBytes(1)))
                    Dim entry = Function(tag As Integer, typ As Integer, v As Integer) BitConverter.GetBytes(CUShort(tag)).Concat(BitConverter.GetBytes(CUShort(typ))).Concat(BitConverter.GetBytes(1)).Concat(BitConverter.GetBytes(v)).ToArray()
                    entries.AddRange({entry(282, 5, rat), entry(283, 5, rat + 8), entry(296, 3, 2)})
                    Dim newIfd = l.Count
                    l.AddRange(BitConverter.GetBytes(CUShort(entries.Count)))
                    l.AddRange(entries.OrderBy(Function(e) BitConverter.ToUInt16(e, 0)).SelectMany(Function(e) e))
                    l.AddRange(b.Skip(ifd + 2 + 12 * n).Take(4))
                    l.RemoveRange(4, 4)
                    l.InsertRange(4, BitConverter.GetBytes(newIfd))
            End Select
            Return l.ToArray()
        End Function
    End Class
End Namespace
