' Replacement for Aspose.Words, written for this project: the members its callers use, handing the
' work on to DocumentFormat.OpenXml (and System.Drawing for rendering pictures). Only Office Open XML
' is handled; the legacy binary .doc format is not supported (loading a non-OOXML file, or Save with
' SaveFormat.Doc, throws).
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
    ''' <summary>A DrawingML picture (w:drawing, inline or anchored) or a VML shape (v:shape/v:rect).</summary>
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

        Private ReadOnly Property Part As OpenXmlPart
            Get
                Return Doc.PartOf(El)
            End Get
        End Property

        Private Function ImageRelId() As String
            If TypeOf El Is W.Drawing Then
                Dim b = El.Descendants(Of A.Blip)().FirstOrDefault()
                Return If(b Is Nothing OrElse b.Embed Is Nothing, Nothing, b.Embed.Value)
            End If
            Dim im = El.Descendants(Of V.ImageData)().FirstOrDefault()
            Return If(im Is Nothing OrElse im.RelationshipId Is Nothing, Nothing, im.RelationshipId.Value)
        End Function

        Friend Function ImageBytes() As Byte()
            Dim id = ImageRelId()
            Dim p As OpenXmlPart = Nothing
            If String.IsNullOrEmpty(id) OrElse Not Part.TryGetPartById(id, p) OrElse Not TypeOf p Is ImagePart Then Return Nothing
            Using s = p.GetStream(), ms As New MemoryStream()
                s.CopyTo(ms)
                Return ms.ToArray()
            End Using
        End Function

        Public ReadOnly Property HasImage As Boolean
            Get
                Dim id = ImageRelId()
                Dim p As OpenXmlPart = Nothing
                Return Not String.IsNullOrEmpty(id) AndAlso Part.TryGetPartById(id, p) AndAlso TypeOf p Is ImagePart
            End Get
        End Property

        ''' <summary>Width in points (extent EMU / 12700, or the VML style width).</summary>
        Public ReadOnly Property Width As Double
            Get
                Return Size(True)
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return Size(False)
            End Get
        End Property

        Private Function Size(wide As Boolean) As Double
            If TypeOf El Is W.Drawing Then
                Dim x = El.Descendants(Of DW.Extent)().FirstOrDefault()
                If x Is Nothing Then Return 0
                Dim v = If(wide, x.Cx, x.Cy)
                Return If(v Is Nothing, 0, v.Value / 12700.0)
            End If
            Dim st = El.GetAttributes().Where(Function(a) a.LocalName = "style").Select(Function(a) a.Value).FirstOrDefault()
            Dim m = System.Text.RegularExpressions.Regex.Match(If(st, ""), "(?:^|;)\s*" & If(wide, "width", "height") & "\s*:\s*([\d.]+)\s*([a-z]*)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Return 0
            Dim n = Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
            Select Case m.Groups(2).Value.ToLowerInvariant()
                Case "in" : Return n * 72
                Case "cm" : Return n * 72 / 2.54
                Case "mm" : Return n * 72 / 25.4
                Case "px", "" : Return n * 0.75
                Case "pc" : Return n * 12
                Case Else : Return n
            End Select
        End Function

        ''' <summary>The address the picture links to. Setting "" removes the link on the picture
        ''' (a:hlinkClick, VML href) and any w:hyperlink around it.</summary>
        Public Property HRef As String
            Get
                Dim hl = El.Descendants(Of A.HyperlinkOnClick)().FirstOrDefault()
                Dim id = If(hl Is Nothing OrElse hl.Id Is Nothing, Nothing, hl.Id.Value)
                If id Is Nothing Then
                    Dim vh = El.GetAttributes().Where(Function(a) a.LocalName = "href").Select(Function(a) a.Value).FirstOrDefault()
                    If vh IsNot Nothing Then Return vh
                    Dim wh = El.Ancestors(Of W.Hyperlink)().FirstOrDefault()
                    If wh Is Nothing Then Return ""
                    If wh.Id Is Nothing Then Return If(wh.Anchor Is Nothing, "", "#" & wh.Anchor.Value)
                    id = wh.Id.Value
                End If
                Dim rel = Part.HyperlinkRelationships.FirstOrDefault(Function(h) h.Id = id)
                Return If(rel Is Nothing, "", rel.Uri.OriginalString)
            End Get
            Set(value As String)
                For Each hl In El.Descendants(Of A.HyperlinkOnClick)().ToList()
                    hl.Remove()
                Next
                For Each a In El.GetAttributes().Where(Function(x) x.LocalName = "href").ToList()
                    El.RemoveAttribute(a.LocalName, a.NamespaceUri)
                Next
                For Each wh In El.Ancestors(Of W.Hyperlink)().ToList()
                    For Each c In wh.ChildElements.ToList()
                        c.Remove() : wh.InsertBeforeSelf(c)
                    Next
                    wh.Remove()
                Next
                If String.IsNullOrEmpty(value) Then Return
                If TypeOf El Is W.Drawing Then
                    Dim dp = El.Descendants(Of DW.DocProperties)().FirstOrDefault()
                    Dim id = Part.AddHyperlinkRelationship(DocumentBuilder.MakeUri(value), True).Id
                    If dp IsNot Nothing Then dp.PrependChild(New A.HyperlinkOnClick() With {.Id = id})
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
        Public Sub New(saveFormat As SaveFormat)
            Select Case saveFormat
                Case SaveFormat.Png, SaveFormat.Jpeg, SaveFormat.Tiff, SaveFormat.Gif, SaveFormat.Bmp
                Case Else
                    Throw New NotSupportedException("Image format " & saveFormat.ToString() & " is not supported.")
            End Select
            Me.SaveFormat = saveFormat
        End Sub
        Public Property SaveFormat As SaveFormat
        Public Property ImageColorMode As ImageColorMode
        Public Property HorizontalResolution As Single = 96
        Public Property VerticalResolution As Single = 96
        Public WriteOnly Property Resolution As Single
            Set(v As Single)
                HorizontalResolution = v : VerticalResolution = v
            End Set
        End Property
    End Class
End Namespace

Namespace Rendering
    ''' <summary>Writes a shape's picture, scaled to the shape's size at the chosen resolution.</summary>
    Public Class ShapeRenderer
        Private ReadOnly _s As Drawing.Shape
        Friend Sub New(s As Drawing.Shape)
            _s = s
        End Sub

        Public Sub Save(fileName As String, options As Saving.ImageSaveOptions)
            ' A FileStream, not System.Drawing's own file access, so Mono's IOMAP maps '\' paths.
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.ReadWrite)
                Save(fs, options)
            End Using
        End Sub

        Public Sub Save(stream As Stream, options As Saving.ImageSaveOptions)
            Dim bytes = _s.ImageBytes()
            If bytes Is Nothing Then Throw New InvalidOperationException("The shape has no image.")
            Dim dx = If(options.HorizontalResolution > 0, options.HorizontalResolution, 96.0F)
            Dim dy = If(options.VerticalResolution > 0, options.VerticalResolution, 96.0F)
            Using src = GD.Image.FromStream(New MemoryStream(bytes))
                Dim w = If(_s.Width > 0, CInt(Math.Round(_s.Width * dx / 72)), src.Width)
                Dim h = If(_s.Height > 0, CInt(Math.Round(_s.Height * dy / 72)), src.Height)
                Using bmp As New GD.Bitmap(Math.Max(w, 1), Math.Max(h, 1), GI.PixelFormat.Format32bppArgb)
                    bmp.SetResolution(dx, dy)
                    Using g = GD.Graphics.FromImage(bmp)
                        If options.SaveFormat <> SaveFormat.Png Then g.Clear(GD.Color.White)
                        g.InterpolationMode = GD.Drawing2D.InterpolationMode.HighQualityBicubic
                        g.DrawImage(src, 0, 0, bmp.Width, bmp.Height)
                    End Using
                    If options.ImageColorMode <> Saving.ImageColorMode.None Then Recolor(bmp, options.ImageColorMode = Saving.ImageColorMode.BlackAndWhite)
                    Dim fmt As GI.ImageFormat
                    Select Case options.SaveFormat
                        Case SaveFormat.Jpeg : fmt = GI.ImageFormat.Jpeg
                        Case SaveFormat.Tiff : fmt = GI.ImageFormat.Tiff
                        Case SaveFormat.Gif : fmt = GI.ImageFormat.Gif
                        Case SaveFormat.Bmp : fmt = GI.ImageFormat.Bmp
                        Case Else : fmt = GI.ImageFormat.Png
                    End Select
                    bmp.Save(stream, fmt)
                End Using
            End Using
        End Sub

        ''' <summary>Grey by luminance; black and white by a threshold at half brightness.</summary>
        Private Shared Sub Recolor(bmp As GD.Bitmap, blackWhite As Boolean)
            Dim r As New GD.Rectangle(0, 0, bmp.Width, bmp.Height)
            Dim data = bmp.LockBits(r, GI.ImageLockMode.ReadWrite, GI.PixelFormat.Format32bppArgb)
            Dim n = Math.Abs(data.Stride) * bmp.Height
            Dim px(n - 1) As Byte
            Runtime.InteropServices.Marshal.Copy(data.Scan0, px, 0, n)
            For i = 0 To n - 4 Step 4
                Dim y = CInt(0.114 * px(i) + 0.587 * px(i + 1) + 0.299 * px(i + 2))
                If blackWhite Then y = If(y >= 128, 255, 0)
                px(i) = CByte(y) : px(i + 1) = CByte(y) : px(i + 2) = CByte(y)
            Next
            Runtime.InteropServices.Marshal.Copy(px, 0, data.Scan0, n)
            bmp.UnlockBits(data)
        End Sub
    End Class
End Namespace
