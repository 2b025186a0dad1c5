' Replacement for Aspose.Words, written for this project: the members its callers use, handing the
' work on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled; the
' legacy binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc,
' throws NotSupportedException).
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports V = DocumentFormat.OpenXml.Vml

Public Enum NodeType
    Any = 0
    Document
    Body
    Table
    Row
    Cell
    Paragraph
    BookmarkStart
    BookmarkEnd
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
    Rtf
    Pdf
    Html
    Text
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
    Dash
    Wavy
End Enum

Public NotInheritable Class ConvertUtil
    Private Sub New()
    End Sub
    Public Shared Function PointToPixel(points As Double, resolution As Double) As Double
        Return points * resolution / 72.0
    End Function
    Public Shared Function PointToPixel(points As Double) As Double
        Return PointToPixel(points, 96)
    End Function
    Public Shared Function PixelToPoint(pixels As Double, resolution As Double) As Double
        Return pixels * 72.0 / resolution
    End Function
End Class

''' <summary>A node of the document tree: a thin wrapper over one OpenXml element.</summary>
Public Class Node
    Friend El As OpenXmlElement
    Friend Doc As Document

    Friend Sub New(doc As Document, el As OpenXmlElement)
        Me.Doc = doc : Me.El = el
    End Sub

    Friend Shared Function Wrap(doc As Document, el As OpenXmlElement) As Node
        If el Is Nothing Then Return Nothing
        Select Case KindOf(el)
            Case NodeType.Run : Return New Run(doc, el)
            Case NodeType.Paragraph : Return New Paragraph(doc, el)
            Case NodeType.Shape : Return New Drawing.Shape(doc, el)
            Case Else : Return New CompositeNode(doc, el)
        End Select
    End Function

    Friend Shared Function KindOf(el As OpenXmlElement) As NodeType
        If TypeOf el Is W.Run Then Return NodeType.Run
        If TypeOf el Is W.Paragraph Then Return NodeType.Paragraph
        If TypeOf el Is W.Drawing OrElse TypeOf el Is V.Shape OrElse TypeOf el Is V.Rectangle Then Return NodeType.Shape
        If TypeOf el Is V.Group Then Return NodeType.GroupShape
        If TypeOf el Is W.Table Then Return NodeType.Table
        If TypeOf el Is W.TableRow Then Return NodeType.Row
        If TypeOf el Is W.TableCell Then Return NodeType.Cell
        If TypeOf el Is W.Body Then Return NodeType.Body
        If TypeOf el Is W.BookmarkStart Then Return NodeType.BookmarkStart
        If TypeOf el Is W.BookmarkEnd Then Return NodeType.BookmarkEnd
        Return NodeType.Any
    End Function

    ''' <summary>Text as Word shows it: runs' text, a paragraph ends with a carriage return.</summary>
    Friend Shared Function TextOf(el As OpenXmlElement) As String
        If TypeOf el Is W.Run Then Return Run.RunText(el)
        If el.LocalName = "Fallback" Then Return ""
        Dim sb As New System.Text.StringBuilder()
        For Each c In el.ChildElements
            sb.Append(TextOf(c))
        Next
        If TypeOf el Is W.Paragraph Then sb.Append(vbCr)
        Return sb.ToString()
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
            If TypeOf p Is W.Run Then p = p.Parent
            If TypeOf p Is W.Picture Then p = p.Parent.Parent
            Return TryCast(Wrap(Doc, p), CompositeNode)
        End Get
    End Property

    Public ReadOnly Property NextSibling As Node
        Get
            Return Wrap(Doc, El.NextSibling())
        End Get
    End Property

    Public ReadOnly Property PreviousSibling As Node
        Get
            Dim p = El.PreviousSibling()
            If TypeOf p Is W.ParagraphProperties OrElse TypeOf p Is W.RunProperties Then Return Nothing
            Return Wrap(Doc, p)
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

    Public Overrides Function ToString() As String
        Return GetText()
    End Function
End Class

Public Class CompositeNode
    Inherits Node
    Friend Sub New(doc As Document, el As OpenXmlElement)
        MyBase.New(doc, el)
    End Sub

    Public Function GetChildNodes(nodeType As NodeType, isDeep As Boolean) As NodeCollection
        Dim found As New List(Of Node)
        For Each root In SearchRoots()
            Dim els = If(isDeep, root.Descendants(), root.ChildElements)
            For Each e In els
                If (nodeType = NodeType.Any OrElse KindOf(e) = nodeType) AndAlso
                   Not e.Ancestors().Any(Function(a) a.LocalName = "Fallback") Then found.Add(Wrap(Doc, e))
            Next
        Next
        Return New NodeCollection(found)
    End Function

    Public Function InsertAfter(newChild As Node, refChild As Node) As Node
        If refChild Is Nothing Then El.PrependChild(newChild.El) Else refChild.El.InsertAfterSelf(newChild.El)
        Return newChild
    End Function

    Public Function InsertBefore(newChild As Node, refChild As Node) As Node
        If refChild Is Nothing Then El.AppendChild(newChild.El) Else refChild.El.InsertBeforeSelf(newChild.El)
        Return newChild
    End Function

    Public Function AppendChild(newChild As Node) As Node
        El.AppendChild(newChild.El)
        Return newChild
    End Function

    Public ReadOnly Property FirstChild As Node
        Get
            Return Wrap(Doc, El.ChildElements.FirstOrDefault(Function(c) Not TypeOf c Is W.ParagraphProperties AndAlso Not TypeOf c Is W.RunProperties))
        End Get
    End Property

    Public ReadOnly Property LastChild As Node
        Get
            Return Wrap(Doc, El.LastChild)
        End Get
    End Property
End Class

Public Class Paragraph
    Inherits CompositeNode
    Friend Sub New(doc As Document, el As OpenXmlElement)
        MyBase.New(doc, el)
    End Sub
End Class

Public Class Run
    Inherits Node
    Friend Sub New(doc As Document, el As OpenXmlElement)
        MyBase.New(doc, el)
    End Sub

    Public Sub New(doc As Document, text As String)
        MyBase.New(doc, New W.Run())
        Me.Text = text
    End Sub

    Public Property Text As String
        Get
            Return RunText(El)
        End Get
        Set(value As String)
            SetText(El, value)
        End Set
    End Property

    Public Overrides Function GetText() As String
        Return RunText(El)
    End Function

    Private Shared Function IsTextPart(c As OpenXmlElement) As Boolean
        Return TypeOf c Is W.Text OrElse TypeOf c Is W.TabChar OrElse TypeOf c Is W.Break OrElse TypeOf c Is W.CarriageReturn
    End Function

    Friend Shared Function RunText(r As OpenXmlElement) As String
        Dim sb As New System.Text.StringBuilder()
        For Each c In r.ChildElements
            If TypeOf c Is W.Text Then
                sb.Append(DirectCast(c, W.Text).Text)
            ElseIf TypeOf c Is W.TabChar Then
                sb.Append(vbTab)
            ElseIf TypeOf c Is W.Break OrElse TypeOf c Is W.CarriageReturn Then
                sb.Append(ChrW(11))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Replaces the run's text children (w:t, w:tab, w:br, w:cr), keeping everything else.</summary>
    Friend Shared Sub SetText(r As OpenXmlElement, value As String)
        Dim old = r.ChildElements.Where(AddressOf IsTextPart).ToList()
        Dim items As New List(Of OpenXmlElement)
        Dim buf As New System.Text.StringBuilder()
        Dim flush = Sub()
                        If buf.Length > 0 Then items.Add(New W.Text(buf.ToString()) With {.Space = SpaceProcessingModeValues.Preserve})
                        buf.Clear()
                    End Sub
        For Each ch In If(value, "")
            If ch = vbTab Then
                flush() : items.Add(New W.TabChar())
            ElseIf ch = ChrW(11) Then
                flush() : items.Add(New W.Break())
            Else
                buf.Append(ch)
            End If
        Next
        flush()
        For Each it In items
            If old.Count > 0 Then old(0).InsertBeforeSelf(it) Else r.AppendChild(it)
        Next
        For Each o In old
            o.Remove()
        Next
    End Sub
End Class

Public Class NodeCollection
    Implements IEnumerable
    Private ReadOnly _items As List(Of Node)
    Friend Sub New(items As List(Of Node))
        _items = items
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property
    Default Public ReadOnly Property Item(index As Integer) As Node
        Get
            Return _items(index)
        End Get
    End Property
    Public Function ToArray() As Node()
        Return _items.ToArray()
    End Function
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _items.GetEnumerator()
    End Function
End Class

Public Class Range
    Friend ReadOnly Doc As Document
    Friend ReadOnly Roots As List(Of OpenXmlElement)
    Friend Sub New(doc As Document, roots As List(Of OpenXmlElement))
        Me.Doc = doc : Me.Roots = roots
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return String.Concat(Roots.Select(Function(r) Node.TextOf(r)))
        End Get
    End Property

    Public ReadOnly Property Fields As Fields.FieldCollection
        Get
            Return New Fields.FieldCollection(Global.Aspose.Words.Fields.Field.Collect(Doc, Roots))
        End Get
    End Property

    Public Sub UnlinkFields()
        For Each f As Fields.Field In Fields
            f.Unlink()
        Next
    End Sub

    ''' <summary>Deletes the text of the range (a run keeps its element, emptied).</summary>
    Public Sub Delete()
        For Each r In Roots
            If TypeOf r Is W.Run Then
                Run.SetText(r, "")
            Else
                For Each x In r.Descendants(Of W.Run)().ToList()
                    x.Remove()
                Next
            End If
        Next
    End Sub

    Public Function Replace(pattern As String, replacement As String) As Integer
        Return Replace(pattern, replacement, New Replacing.FindReplaceOptions())
    End Function

    Public Function Replace(pattern As String, replacement As String, options As Replacing.FindReplaceOptions) As Integer
        If String.IsNullOrEmpty(pattern) Then Throw New ArgumentException("The pattern must not be empty.")
        If options Is Nothing Then options = New Replacing.FindReplaceOptions()
        Dim p = System.Text.RegularExpressions.Regex.Escape(pattern)
        If options.FindWholeWordsOnly Then p = "(?<!\w)" & p & "(?!\w)"
        Dim ro = If(options.MatchCase, System.Text.RegularExpressions.RegexOptions.None, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Return Replacing.Engine.Execute(Doc, Roots, New System.Text.RegularExpressions.Regex(p, ro), replacement, options)
    End Function

    Public Function Replace(pattern As System.Text.RegularExpressions.Regex, replacement As String, options As Replacing.FindReplaceOptions) As Integer
        Return Replacing.Engine.Execute(Doc, Roots, pattern, replacement, If(options, New Replacing.FindReplaceOptions()))
    End Function
End Class

Public Class Document
    Inherits CompositeNode
    Friend Pkg As WordprocessingDocument
    Private _props As Properties.BuiltInDocumentProperties

    Public Sub New(fileName As String)
        Me.New(File.ReadAllBytes(fileName))
    End Sub

    Public Sub New(stream As Stream)
        Me.New(ReadAll(stream))
    End Sub

    Private Sub New(bytes As Byte())
        MyBase.New(Nothing, Nothing)
        If bytes.Length < 4 OrElse bytes(0) <> &H50 OrElse bytes(1) <> &H4B Then
            Throw New NotSupportedException("Only Office Open XML documents (.docx/.docm/.dotx/.dotm) are supported; the binary .doc format is not.")
        End If
        Dim ms As New MemoryStream()
        ms.Write(bytes, 0, bytes.Length)
        ms.Position = 0
        Pkg = WordprocessingDocument.Open(ms, True)
        El = Pkg.MainDocumentPart.Document
        Doc = Me
    End Sub

    Private Shared Function ReadAll(s As Stream) As Byte()
        Dim ms As New MemoryStream()
        s.CopyTo(ms)
        Return ms.ToArray()
    End Function

    ''' <summary>The parts whose content belongs to the document's text: body, headers, footers, notes.</summary>
    Friend Function Parts() As List(Of OpenXmlPart)
        Dim m = Pkg.MainDocumentPart
        Dim l As New List(Of OpenXmlPart) From {m}
        l.AddRange(m.HeaderParts) : l.AddRange(m.FooterParts)
        If m.FootnotesPart IsNot Nothing Then l.Add(m.FootnotesPart)
        If m.EndnotesPart IsNot Nothing Then l.Add(m.EndnotesPart)
        Return l
    End Function

    Friend Function PartOf(el As OpenXmlElement) As OpenXmlPart
        Dim root = el
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        For Each p In Parts()
            If p.RootElement Is root Then Return p
        Next
        Return Pkg.MainDocumentPart
    End Function

    Friend Overrides Function SearchRoots() As List(Of OpenXmlElement)
        Return Parts().Select(Function(p) p.RootElement).Where(Function(r) r IsNot Nothing).ToList()
    End Function

    Friend Function NextDocPrId() As UInteger
        Dim ids = SearchRoots().SelectMany(Function(r) r.Descendants(Of DW.DocProperties)()).Select(Function(d) If(d.Id Is Nothing, 0UI, d.Id.Value))
        Return If(ids.Any(), ids.Max(), 0UI) + 1UI
    End Function

    Public Overrides ReadOnly Property NodeType As NodeType
        Get
            Return NodeType.Document
        End Get
    End Property

    ''' <summary>The page count the document records (docProps/app.xml Pages); 1 when absent.</summary>
    Public ReadOnly Property PageCount As Integer
        Get
            Dim n As Integer
            Dim ep = Pkg.ExtendedFilePropertiesPart
            If ep IsNot Nothing AndAlso ep.Properties IsNot Nothing AndAlso ep.Properties.Pages IsNot Nothing AndAlso
               Integer.TryParse(ep.Properties.Pages.Text, n) AndAlso n > 0 Then Return n
            Return 1
        End Get
    End Property

    Public ReadOnly Property BuiltInDocumentProperties As Properties.BuiltInDocumentProperties
        Get
            If _props Is Nothing Then _props = New Properties.BuiltInDocumentProperties(Me)
            Return _props
        End Get
    End Property

    Public Sub Unprotect()
        Dim sp = Pkg.MainDocumentPart.DocumentSettingsPart
        If sp Is Nothing OrElse sp.Settings Is Nothing Then Return
        For Each d In sp.Settings.Elements(Of W.DocumentProtection)().ToList()
            d.Remove()
        Next
    End Sub

    Public Sub UnlinkFields()
        Range.UnlinkFields()
    End Sub

    Public Sub Save(fileName As String)
        Dim ext = Path.GetExtension(fileName.Replace("\", "/")).ToLowerInvariant()
        Save(fileName, If(ext = ".doc" OrElse ext = ".dot", SaveFormat.Doc, SaveFormat.Docx))
    End Sub

    Public Sub Save(fileName As String, saveFormat As SaveFormat)
        Dim bytes = ToBytes(saveFormat)
        Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            fs.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

    Public Sub Save(stream As Stream, saveFormat As SaveFormat)
        Dim bytes = ToBytes(saveFormat)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>The package as OOXML bytes; the document keeps its own type (docx/docm/dotm...).</summary>
    Private Function ToBytes(fmt As SaveFormat) As Byte()
        Select Case fmt
            Case SaveFormat.Docx, SaveFormat.Docm, SaveFormat.Dotx, SaveFormat.Dotm
            Case Else
                Throw New NotSupportedException("Saving as " & fmt.ToString() & " is not supported; only Office Open XML is written.")
        End Select
        ' Pictures brought in from other documents may repeat drawing ids: number them afresh.
        Dim dps = SearchRoots().SelectMany(Function(r) r.Descendants(Of DW.DocProperties)()).ToList()
        If dps.Select(Function(d) If(d.Id Is Nothing, 0UI, d.Id.Value)).Distinct().Count() <> dps.Count Then
            For i = 0 To dps.Count - 1
                dps(i).Id = CUInt(i + 1)
            Next
        End If
        Pkg.Save()
        Dim ms As New MemoryStream()
        Using c = Pkg.Clone(ms)
        End Using
        Return ms.ToArray()
    End Function
End Class
