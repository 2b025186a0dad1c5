' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled: the legacy
' binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports V = DocumentFormat.OpenXml.Vml

Public Enum NodeType
    Any = 0
    Document
    Paragraph
    Run
    Shape
    GroupShape
End Enum

Public Enum SaveFormat
    Unknown = 0
    Doc
    Dot
    Docx
    Docm
    Dotx
    Dotm
    Tiff
    Png
    Bmp
    Jpeg
    Gif
End Enum

Public Enum ImportFormatMode
    UseDestinationStyles = 0
    KeepSourceFormatting = 1
    KeepDifferentStyles = 2
End Enum

Public Enum Underline
    None = 0
    [Single]
    Words
    [Double]
    Dotted
    Thick
End Enum

Public NotInheritable Class ConvertUtil
    Public Shared Function PointToPixel(points As Double, resolution As Double) As Double
        Return points * resolution / 72.0
    End Function
End Class

' A node of the document tree: a thin wrapper over one OpenXml element.
Public Class Node
    Friend El As OpenXmlElement
    Friend Doc As Document

    Friend Sub New(doc As Document, el As OpenXmlElement)
        Me.Doc = doc : Me.El = el
    End Sub

    Friend Shared Function Wrap(doc As Document, el As OpenXmlElement) As Node
        ' Each call builds a new wrapper, so two lookups of one element (through NextSibling,
        ' ParentNode or GetChildNodes) give different objects and comparing them with Is fails;
        ' Aspose.Words holds each node of its tree as one object.
        If el Is Nothing Then Return Nothing
        Select Case KindOf(el)
            Case NodeType.Run : Return New Run(doc, el)
            Case NodeType.Shape : Return New Drawing.Shape(doc, el)
            Case Else : Return New CompositeNode(doc, el)
        End Select
    End Function

    Friend Shared Function KindOf(el As OpenXmlElement) As NodeType
        If TypeOf el Is W.Run Then Return NodeType.Run
        If TypeOf el Is W.Paragraph Then Return NodeType.Paragraph
        If TypeOf el Is W.Drawing OrElse TypeOf el Is V.Shape OrElse TypeOf el Is V.Rectangle Then Return NodeType.Shape
        If TypeOf el Is V.Group Then Return NodeType.GroupShape
        ' Every other element, such as a table, cell, section or bookmark, reports NodeType.Any in
        ' this stub, whereas Aspose.Words gives each of these its own node type.
        Return NodeType.Any
    End Function

    ' Text as Word shows it: the runs' text; a paragraph ends with a carriage return.
    Friend Shared Function TextOf(el As OpenXmlElement) As String
        If TypeOf el Is W.Run Then Return Run.RunText(el)
        If el.LocalName = "Fallback" Then Return ""
        Return String.Concat(el.ChildElements.Select(AddressOf TextOf)) & If(TypeOf el Is W.Paragraph, vbCr, "")
    End Function

    Public ReadOnly Property Document As Document
        Get
            Return Doc
        End Get
    End Property

    Public Overridable ReadOnly Property NodeType As NodeType
        Get
            Return KindOf(El)
        End Get
    End Property

    Public ReadOnly Property ParentNode As CompositeNode
        Get
            Dim p = El.Parent
            If TypeOf p Is W.Picture Then p = p.Parent
            If TypeOf p Is W.Run Then p = p.Parent
            Return TryCast(Wrap(Doc, p), CompositeNode)
        End Get
    End Property

    Public ReadOnly Property NextSibling As Node
        Get
            Return Wrap(Doc, El.NextSibling())
        End Get
    End Property

    Public Overridable Function GetText() As String
        Return TextOf(El)
    End Function

    Public Function Clone(isCloneChildren As Boolean) As Node
        Return Wrap(Doc, El.CloneNode(isCloneChildren))
    End Function

    Public Sub Remove()
        El.Remove()
    End Sub

    Friend Overridable Function SearchRoots() As List(Of OpenXmlElement)
        Return New List(Of OpenXmlElement) From {El}
    End Function

    Public ReadOnly Property Range As Range
        Get
            Return New Range(Doc, SearchRoots())
        End Get
    End Property
End Class

Public Class CompositeNode
    Inherits Node
    Friend Sub New(doc As Document, el As OpenXmlElement)
        MyBase.New(doc, el)
    End Sub

    ' Nodes of the type below this one (mc:Fallback copies left out).
    Public Function GetChildNodes(nodeType As NodeType, isDeep As Boolean) As NodeCollection
        Dim found As New List(Of Node)
        For Each root In SearchRoots()
            For Each e In If(isDeep, root.Descendants(), root.ChildElements)
                If (nodeType = NodeType.Any OrElse KindOf(e) = nodeType) AndAlso
                   Not e.Ancestors().Any(Function(a) a.LocalName = "Fallback") Then found.Add(Wrap(Doc, e))
            Next
        Next
        ' The collection is a snapshot taken at this call, so nodes added or removed later do not
        ' show in it; Aspose.Words' NodeCollection is live.
        Return New NodeCollection(found)
    End Function

    Public Function InsertAfter(newChild As Node, refChild As Node) As Node
        If refChild Is Nothing Then El.PrependChild(newChild.El) Else refChild.El.InsertAfterSelf(newChild.El)
        Return newChild
    End Function
End Class

Public Class Run
    Inherits Node
    Friend Sub New(doc As Document, el As OpenXmlElement)
        MyBase.New(doc, el)
    End Sub

    Public Property Text As String
        Get
            Return RunText(El)
        End Get
        Set(value As String)
            SetText(El, value)
        End Set
    End Property

    Private Shared Function IsTextPart(c As OpenXmlElement) As Boolean
        Return TypeOf c Is W.Text OrElse TypeOf c Is W.TabChar OrElse TypeOf c Is W.Break OrElse TypeOf c Is W.CarriageReturn
    End Function

    ' w:t text, w:tab as a tab, w:br and w:cr as a line break (char 11).
    Friend Shared Function RunText(r As OpenXmlElement) As String
        Return String.Concat(r.ChildElements.Where(AddressOf IsTextPart).Select(
            Function(c) If(TypeOf c Is W.Text, c.InnerText, If(TypeOf c Is W.TabChar, vbTab, ChrW(11)))))
    End Function

    ' Replaces the run's text children, keeping everything else (formatting, pictures).
    Friend Shared Sub SetText(r As OpenXmlElement, value As String)
        Dim old = r.ChildElements.Where(AddressOf IsTextPart).ToList()
        Dim items As New List(Of OpenXmlElement)
        For Each part In System.Text.RegularExpressions.Regex.Split(If(value, ""), "([\t\v])")
            If part = vbTab Then
                items.Add(New W.TabChar())
            ElseIf part = ChrW(11) Then
                items.Add(New W.Break())
            ElseIf part <> "" Then
                items.Add(New W.Text(part) With {.Space = SpaceProcessingModeValues.Preserve})
            End If
        Next
        For Each it In items
            If old.Count > 0 Then old(0).InsertBeforeSelf(it) Else r.AppendChild(it)
        Next
        old.ForEach(Sub(o) o.Remove())
    End Sub
End Class

Public Class NodeCollection
    Inherits ObjectModel.ReadOnlyCollection(Of Node)
    Friend Sub New(items As List(Of Node))
        MyBase.New(items)
    End Sub
End Class

Public Class Range
    Private ReadOnly _doc As Document, _roots As List(Of OpenXmlElement)
    Friend Sub New(doc As Document, roots As List(Of OpenXmlElement))
        _doc = doc : _roots = roots
    End Sub

    Public ReadOnly Property Fields As Fields.FieldCollection
        Get
            Return New Fields.FieldCollection(Global.Aspose.Words.Fields.Field.Collect(_doc, _roots))
        End Get
    End Property

    Public Sub UnlinkFields()
        For Each f As Fields.Field In Fields
            f.Unlink()
        Next
    End Sub

    ' Deletes the range's text (a run stays, emptied; other nodes lose their runs).
    Public Sub Delete()
        For Each r In _roots
            If TypeOf r Is W.Run Then Run.SetText(r, "") Else r.Descendants(Of W.Run)().ToList().ForEach(Sub(x) x.Remove())
        Next
    End Sub

    ' Finds the text literally (MatchCase, FindWholeWordsOnly honoured) and replaces it, or hands
    ' each match to options.ReplacingCallback. Returns the number of replacements made.
    Public Function Replace(pattern As String, replacement As String, Optional options As Replacing.FindReplaceOptions = Nothing) As Integer
        If String.IsNullOrEmpty(pattern) Then Throw New ArgumentException("The pattern must not be empty.")
        If options Is Nothing Then options = New Replacing.FindReplaceOptions()
        Dim p = System.Text.RegularExpressions.Regex.Escape(pattern)
        If options.FindWholeWordsOnly Then p = "(?<!\w)" & p & "(?!\w)"
        Dim rx As New System.Text.RegularExpressions.Regex(p, If(options.MatchCase, 0, System.Text.RegularExpressions.RegexOptions.IgnoreCase))
        Return Replacing.Engine.Execute(_doc, _roots, rx, replacement, options)
    End Function
End Class

Public Class Document
    Inherits CompositeNode
    Friend Pkg As WordprocessingDocument
    Private _props As Properties.BuiltInDocumentProperties

    ' Reads the file into memory, so Save may write anywhere, the source file included.
    Public Sub New(fileName As String)
        MyBase.New(Nothing, Nothing)
        Dim bytes = File.ReadAllBytes(fileName)
        If bytes.Length < 4 OrElse bytes(0) <> &H50 OrElse bytes(1) <> &H4B Then
            Throw New NotSupportedException("Only Office Open XML documents (.docx/.docm/.dotx/.dotm) are supported, not the binary .doc format.")
        End If
        Dim ms As New MemoryStream()
        ms.Write(bytes, 0, bytes.Length)
        ms.Position = 0
        Pkg = WordprocessingDocument.Open(ms, True)
        If Pkg.CoreFilePropertiesPart Is Nothing Then
            ' The built-in properties are written only into a core properties part that the
            ' package already had when it was opened.
            Using Xml As New MemoryStream(Text.Encoding.UTF8.GetBytes("<cp:coreProperties xmlns:cp=""http://schemas.openxmlformats.org/package/2006/metadata/core-properties""/>"))
                Pkg.AddCoreFilePropertiesPart().FeedData(Xml)
            End Using
            Pkg.Dispose()
            Pkg = WordprocessingDocument.Open(New MemoryStream(ms.ToArray()), True)
        End If
        El = Pkg.MainDocumentPart.Document
        Doc = Me
    End Sub

    ' The parts holding the document's text: body, headers, footers, notes.
    Friend Function Parts() As List(Of OpenXmlPart)
        Dim m = Pkg.MainDocumentPart
        Dim l As New List(Of OpenXmlPart) From {m}
        l.AddRange(m.HeaderParts) : l.AddRange(m.FooterParts)
        If m.FootnotesPart IsNot Nothing Then l.Add(m.FootnotesPart)
        If m.EndnotesPart IsNot Nothing Then l.Add(m.EndnotesPart)
        Return l
    End Function

    Friend Function PartOf(el As OpenXmlElement) As OpenXmlPart
        Dim root = If(el.Ancestors().LastOrDefault(), el)
        Return If(Parts().FirstOrDefault(Function(p) p.RootElement Is root), Pkg.MainDocumentPart)
    End Function

    Friend Overrides Function SearchRoots() As List(Of OpenXmlElement)
        Return Parts().Where(Function(p) p.RootElement IsNot Nothing).Select(Function(p) CType(p.RootElement, OpenXmlElement)).ToList()
    End Function

    Friend Function DocPrs() As List(Of DW.DocProperties)
        Return SearchRoots().SelectMany(Function(r) r.Descendants(Of DW.DocProperties)()).ToList()
    End Function

    Public Overrides ReadOnly Property NodeType As NodeType
        Get
            Return NodeType.Document
        End Get
    End Property

    ' The page count the document records (docProps/app.xml Pages); 1 when absent.
    Public ReadOnly Property PageCount As Integer
        Get
            ' Only the stored value is read, so it can be stale; Aspose.Words instead lays the
            ' document out to count its pages.
            Dim n As Integer, pg = Pkg.ExtendedFilePropertiesPart?.Properties?.Pages
            Return If(pg IsNot Nothing AndAlso Integer.TryParse(pg.Text, n) AndAlso n > 0, n, 1)
        End Get
    End Property

    Public ReadOnly Property BuiltInDocumentProperties As Properties.BuiltInDocumentProperties
        Get
            If _props Is Nothing Then _props = New Properties.BuiltInDocumentProperties(Pkg)
            Return _props
        End Get
    End Property

    Public Sub Unprotect()
        Pkg.MainDocumentPart.DocumentSettingsPart?.Settings?.Elements(Of W.DocumentProtection)().ToList().ForEach(Sub(d) d.Remove())
    End Sub

    Public Sub UnlinkFields()
        Range.UnlinkFields()
    End Sub

    ' Saves as Office Open XML unless the name ends in .doc or .dot (then it throws).
    Public Sub Save(fileName As String)
        Dim ext = Path.GetExtension(fileName.Replace("\", "/")).ToLowerInvariant()
        ' Any other extension, .pdf, .rtf or .html included, still gets the Office Open XML
        ' package under that name, whereas Aspose.Words picks the output format from the
        ' extension.
        Save(fileName, If(ext = ".doc" OrElse ext = ".dot", SaveFormat.Doc, SaveFormat.Docx))
    End Sub

    ' Writes the package; the document keeps its own type (docx, docm, dotm...).
    Public Sub Save(fileName As String, saveFormat As SaveFormat)
        If saveFormat < SaveFormat.Docx OrElse saveFormat > SaveFormat.Dotm Then
            Throw New NotSupportedException("Saving as " & saveFormat.ToString() & " is not supported; only Office Open XML is written.")
        End If
        ' Pictures brought in from other documents may repeat drawing ids: number them afresh.
        Dim dps = DocPrs()
        If dps.Select(Function(d) d.Id?.Value).Distinct().Count() <> dps.Count Then
            For i = 0 To dps.Count - 1
                dps(i).Id = CUInt(i + 1)
            Next
        End If
        If _props IsNot Nothing Then _props.Flush()
        Pkg.Save()
        Dim ms As New MemoryStream()
        Pkg.Clone(ms).Dispose()
        Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            ms.WriteTo(fs)
        End Using
    End Sub
End Class
