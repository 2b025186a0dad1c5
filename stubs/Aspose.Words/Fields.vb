' Replacement for Aspose.Words, written for this project: the members its callers use, handing the
' work on to DocumentFormat.OpenXml. Only Office Open XML is handled; the legacy binary .doc format is
' not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports DocumentFormat.OpenXml
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Fields
    ''' <summary>A field: w:fldSimple, w:hyperlink (a HYPERLINK field in Word's model), or a complex
    ''' field made of runs holding fldChar begin / separate / end.</summary>
    Public Class Field
        Friend ReadOnly Doc As Document
        Friend ReadOnly Start As OpenXmlElement
        Friend Sep As OpenXmlElement
        Friend Fin As OpenXmlElement

        Friend Sub New(doc As Document, start As OpenXmlElement)
            Me.Doc = doc : Me.Start = start
        End Sub

        Friend Shared Function Collect(doc As Document, roots As List(Of OpenXmlElement)) As List(Of Field)
            Dim found As New List(Of Field)
            For Each root In roots
                Dim open As New Stack(Of Field)
                For Each e In root.Descendants()
                    If TypeOf e Is W.SimpleField OrElse TypeOf e Is W.Hyperlink Then
                        found.Add(New Field(doc, e))
                    ElseIf TypeOf e Is W.FieldChar AndAlso TypeOf e.Parent Is W.Run Then
                        Dim t = DirectCast(e, W.FieldChar).FieldCharType
                        Dim kind = If(t Is Nothing, "", t.InnerText)
                        If kind = "begin" Then
                            Dim f As New Field(doc, e.Parent)
                            found.Add(f) : open.Push(f)
                        ElseIf kind = "separate" AndAlso open.Count > 0 Then
                            open.Peek().Sep = e.Parent
                        ElseIf kind = "end" AndAlso open.Count > 0 Then
                            open.Pop().Fin = e.Parent
                        End If
                    End If
                Next
            Next
            Return found
        End Function

        ''' <summary>The field code (instruction text).</summary>
        Public Function GetFieldCode() As String
            If TypeOf Start Is W.SimpleField Then Return DirectCast(Start, W.SimpleField).Instruction?.Value
            If TypeOf Start Is W.Hyperlink Then Return "HYPERLINK"
            Dim sb As New System.Text.StringBuilder()
            Dim stopAt = If(Sep, Fin)
            Dim e = Start.NextSibling()
            While e IsNot Nothing AndAlso e IsNot stopAt
                For Each it In e.Descendants(Of W.FieldCode)()
                    sb.Append(it.Text)
                Next
                e = e.NextSibling()
            End While
            Return sb.ToString().Trim()
        End Function

        ''' <summary>Replaces the field with its result text.</summary>
        Public Sub Unlink()
            If Start.Parent Is Nothing Then Return
            If Fin Is Nothing AndAlso Sep Is Nothing Then
                If TypeOf Start Is W.SimpleField OrElse TypeOf Start Is W.Hyperlink Then
                    For Each c In Start.ChildElements.ToList()
                        c.Remove()
                        If TypeOf c Is W.Run OrElse TypeOf c Is W.Hyperlink OrElse TypeOf c Is W.SimpleField OrElse
                           TypeOf c Is W.BookmarkStart OrElse TypeOf c Is W.BookmarkEnd Then Start.InsertBeforeSelf(c)
                    Next
                    Start.Remove()
                End If
                Return
            End If
            Dim root = Start
            While root.Parent IsNot Nothing
                root = root.Parent
            End While
            Dim runs = root.Descendants(Of W.Run)().ToList()
            Dim i0 = runs.IndexOf(CType(Start, W.Run))
            Dim iE = If(Fin Is Nothing, runs.Count - 1, runs.IndexOf(CType(Fin, W.Run)))
            Dim iS = If(Sep Is Nothing OrElse Sep.Parent Is Nothing, iE, runs.IndexOf(CType(Sep, W.Run)))
            If i0 < 0 OrElse iE < 0 Then Return
            For k = i0 To iS
                runs(k).Remove()
            Next
            If iE > iS Then runs(iE).Remove()
        End Sub
    End Class

    Public Class FieldCollection
        Implements IEnumerable
        Private ReadOnly _items As List(Of Field)
        Friend Sub New(items As List(Of Field))
            _items = items
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Field
            Get
                Return _items(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class
End Namespace
