' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled: the legacy
' binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

' Formatting given to the runs a DocumentBuilder inserts.
Public Class Font
    Public Property Color As Color = Color.Empty
    Public Property Underline As Underline

    Public Sub ClearFormatting()
        Color = Color.Empty : Underline = Underline.None
    End Sub

    Friend Function ToRunProperties() As W.RunProperties
        Dim rp As New W.RunProperties()
        If Not Color.IsEmpty Then rp.AppendChild(New W.Color() With {.Val = (Color.ToArgb() And &HFFFFFF).ToString("X6")})
        If Underline <> Underline.None Then rp.AppendChild(New W.Underline() With {.Val = New W.UnderlineValues(
            {"none", "single", "words", "double", "dotted", "thick"}(CInt(Underline)))})
        Return If(rp.HasChildren, rp, Nothing)
    End Function
End Class

' Inserts content at a cursor: before a node inside a paragraph, or at the paragraph's end.
Public Class DocumentBuilder
    Private _para, _before As OpenXmlElement

    Public ReadOnly Property Document As Document
    Public ReadOnly Property Font As New Font()

    ' The cursor starts at the beginning of the document.
    Public Sub New(doc As Document)
        Document = doc
        Dim body = doc.Pkg.MainDocumentPart.Document.Body
        _para = body.Descendants(Of W.Paragraph)().FirstOrDefault()
        If _para Is Nothing Then _para = body.PrependChild(New W.Paragraph())
        _before = _para.ChildElements.FirstOrDefault(Function(c) Not TypeOf c Is W.ParagraphProperties)
    End Sub

    Public ReadOnly Property CurrentNode As Node
        Get
            Return Node.Wrap(Document, _before)
        End Get
    End Property

    ' Puts the cursor before the node (a run, or a shape's run); for a paragraph, at its start.
    Public Sub MoveTo(node As Node)
        Dim el = node.El
        If TypeOf el Is W.Paragraph Then
            _para = el
            _before = el.ChildElements.FirstOrDefault(Function(c) Not TypeOf c Is W.ParagraphProperties)
        Else
            _before = If(TypeOf el Is W.Run, el, If(el.Ancestors(Of W.Run)().FirstOrDefault(), el))
            _para = el.Ancestors(Of W.Paragraph)().First()
        End If
    End Sub

    Private Sub Put(el As OpenXmlElement)
        If _before?.Parent IsNot Nothing Then _before.InsertBeforeSelf(el) Else _para.AppendChild(el)
    End Sub

    Private Function MakeRun(text As String) As W.Run
        Dim r As New W.Run()
        Dim rp = Font.ToRunProperties()
        If rp IsNot Nothing Then r.AppendChild(rp)
        Run.SetText(r, text)
        Return r
    End Function

    Friend Shared Function MakeUri(s As String) As Uri
        Dim u As Uri = Nothing
        Return If(Uri.TryCreate(s, UriKind.Absolute, u), u, New Uri(Uri.EscapeUriString(s), UriKind.Relative))
    End Function

    ' A w:hyperlink to an external address (or a bookmark) holding the text in the builder's font.
    Public Function InsertHyperlink(displayText As String, urlOrBookmark As String, isBookmark As Boolean) As Fields.Field
        Dim h As New W.Hyperlink() With {.History = True}
        If isBookmark Then
            h.Anchor = urlOrBookmark
        Else
            h.Id = Document.PartOf(_para).AddHyperlinkRelationship(MakeUri(urlOrBookmark), True).Id
        End If
        h.AppendChild(MakeRun(displayText))
        Put(h)
        Return New Fields.Field(h)
    End Function

    ' The picture as a new image part, shown by an inline drawing at its natural size.
    Public Function InsertImage(fileName As String) As Drawing.Shape
        Dim bytes = File.ReadAllBytes(fileName)
        Dim ct As String, cx As Long, cy As Long
        Using img = Image.FromStream(New MemoryStream(bytes))
            ct = If(Imaging.ImageCodecInfo.GetImageDecoders().FirstOrDefault(Function(c) c.FormatID = img.RawFormat.Guid)?.MimeType, "image/png")
            cx = CLng(img.Width / If(img.HorizontalResolution > 0, img.HorizontalResolution, 96) * 914400)
            cy = CLng(img.Height / If(img.VerticalResolution > 0, img.VerticalResolution, 96) * 914400)
        End Using
        Dim part = Document.PartOf(_para)
        Dim ip = part.AddNewPart(Of ImagePart)(ct, Nothing)
        ip.FeedData(New MemoryStream(bytes))
        Dim id = Document.DocPrs().Select(Function(d) If(d.Id?.Value, 0UI)).DefaultIfEmpty(0UI).Max() + 1UI
        Dim drawing As New W.Drawing("<w:drawing xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main"" " &
            "xmlns:wp=""http://schemas.openxmlformats.org/drawingml/2006/wordprocessingDrawing"" xmlns:a=""http://schemas.openxmlformats.org/drawingml/2006/main"" " &
            "xmlns:pic=""http://schemas.openxmlformats.org/drawingml/2006/picture"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships"">" &
            $"<wp:inline><wp:extent cx=""{cx}"" cy=""{cy}""/><wp:docPr id=""{id}"" name=""Picture {id}""/>" &
            "<a:graphic><a:graphicData uri=""http://schemas.openxmlformats.org/drawingml/2006/picture"">" &
            $"<pic:pic><pic:nvPicPr><pic:cNvPr id=""0"" name=""Picture {id}""/><pic:cNvPicPr/></pic:nvPicPr><pic:blipFill><a:blip r:embed=""{part.GetIdOfPart(ip)}""/><a:stretch><a:fillRect/></a:stretch></pic:blipFill>" &
            $"<pic:spPr><a:xfrm><a:off x=""0"" y=""0""/><a:ext cx=""{cx}"" cy=""{cy}""/></a:xfrm><a:prstGeom prst=""rect""/></pic:spPr></pic:pic></a:graphicData></a:graphic></wp:inline></w:drawing>")
        Put(New W.Run(drawing))
        Return New Drawing.Shape(Document, drawing)
    End Function

    ' Splits the paragraph at the cursor and puts the other document's body between the halves,
    ' with copies of the pictures and links it refers to and of the styles this document lacks. The
    ' cursor stays before the same node, now in the second half.
    Public Function InsertDocument(src As Document, mode As ImportFormatMode) As Node
        Dim tail As New W.Paragraph()
        Dim pPr = _para.GetFirstChild(Of W.ParagraphProperties)()
        If pPr IsNot Nothing Then tail.AppendChild(pPr.CloneNode(True)).RemoveAllChildren(Of W.SectionProperties)()
        If _before IsNot Nothing Then
            Dim top = _before
            While top.Parent IsNot _para
                top = top.Parent
            End While
            For Each m In {top}.Concat(top.ElementsAfter()).ToList()
                m.Remove()
                tail.AppendChild(m)
            Next
        End If
        _para.InsertAfterSelf(tail)
        Dim srcPart = src.Pkg.MainDocumentPart, dstPart = Document.PartOf(_para)
        Dim map As New Dictionary(Of String, String)
        Dim anchor = _para
        For Each c In srcPart.Document.Body.ChildElements.Where(Function(x) Not TypeOf x Is W.SectionProperties)
            Dim cl = c.CloneNode(True)
            cl.Descendants(Of W.SectionProperties)().ToList().ForEach(Sub(s) s.Remove())
            For Each e In cl.Descendants().ToList()
                For Each a In e.GetAttributes().Where(Function(x) x.NamespaceUri = "http://schemas.openxmlformats.org/officeDocument/2006/relationships").ToList()
                    If Not map.ContainsKey(a.Value) Then map(a.Value) = CopyRel(srcPart, dstPart, a.Value)
                    If map(a.Value) IsNot Nothing Then e.SetAttribute(New OpenXmlAttribute(a.Prefix, a.LocalName, a.NamespaceUri, map(a.Value)))
                Next
            Next
            anchor = anchor.InsertAfterSelf(cl)
        Next
        Dim ss = srcPart.StyleDefinitionsPart?.Styles, ds = Document.Pkg.MainDocumentPart.StyleDefinitionsPart?.Styles
        If ss IsNot Nothing AndAlso ds IsNot Nothing Then
            Dim have = ds.Elements(Of W.Style)().Select(Function(s) s.StyleId?.Value).ToList()
            For Each s In ss.Elements(Of W.Style)().Where(Function(x) Not have.Contains(x.StyleId?.Value))
                ds.AppendChild(s.CloneNode(True))
            Next
        End If
        _para = tail
        Return Node.Wrap(Document, anchor)
    End Function

    ' Gives the destination part its own copy of what relationship id points to in the source.
    Private Shared Function CopyRel(src As OpenXmlPart, dst As OpenXmlPart, id As String) As String
        Dim p As OpenXmlPart = Nothing
        If src.TryGetPartById(id, p) Then
            If Not TypeOf p Is ImagePart Then Return dst.GetIdOfPart(dst.AddPart(p))
            Dim np = dst.AddNewPart(Of ImagePart)(p.ContentType, Nothing)
            Using s = p.GetStream()
                np.FeedData(s)
            End Using
            Return dst.GetIdOfPart(np)
        End If
        Dim h = src.HyperlinkRelationships.FirstOrDefault(Function(x) x.Id = id)
        If h IsNot Nothing Then Return dst.AddHyperlinkRelationship(h.Uri, h.IsExternal).Id
        Dim x2 = src.ExternalRelationships.FirstOrDefault(Function(x) x.Id = id)
        Return If(x2 Is Nothing, Nothing, dst.AddExternalRelationship(x2.RelationshipType, x2.Uri).Id)
    End Function
End Class
