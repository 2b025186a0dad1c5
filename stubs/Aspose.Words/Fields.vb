' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled: the legacy
' binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports DocumentFormat.OpenXml
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Fields
    ' A field: w:fldSimple, w:hyperlink (a HYPERLINK field to Word), or a complex field whose
    ' runs hold fldChar begin / separate / end.
    Public Class Field
        Private ReadOnly _start As OpenXmlElement
        Private _sep, _fin As OpenXmlElement

        Friend Sub New(start As OpenXmlElement)
            _start = start
        End Sub

        Friend Shared Function Collect(doc As Document, roots As List(Of OpenXmlElement)) As List(Of Field)
            Dim found As New List(Of Field)
            For Each root In roots
                Dim open As New Stack(Of Field)
                For Each e In root.Descendants()
                    If TypeOf e Is W.SimpleField OrElse TypeOf e Is W.Hyperlink Then
                        found.Add(New Field(e))
                    ElseIf TypeOf e Is W.FieldChar AndAlso TypeOf e.Parent Is W.Run Then
                        Dim kind = DirectCast(e, W.FieldChar).FieldCharType?.InnerText
                        If kind = "begin" Then
                            open.Push(New Field(e.Parent))
                            found.Add(open.Peek())
                        ElseIf kind = "separate" AndAlso open.Count > 0 Then
                            open.Peek()._sep = e.Parent
                        ElseIf kind = "end" AndAlso open.Count > 0 Then
                            open.Pop()._fin = e.Parent
                        End If
                    End If
                Next
            Next
            Return found
        End Function

        ' Replaces the field with its result: the code and the field marks go.
        Public Sub Unlink()
            If _start.Parent Is Nothing Then Return
            If Not TypeOf _start Is W.Run Then
                For Each c In _start.ChildElements.ToList()
                    c.Remove()
                    If Not TypeOf c Is W.FieldData Then _start.InsertBeforeSelf(c)
                Next
                _start.Remove()
                Return
            End If
            Dim runs = _start.Ancestors().Last().Descendants(Of W.Run)().ToList()
            Dim i0 = runs.IndexOf(CType(_start, W.Run))
            Dim iEnd = If(_fin Is Nothing, runs.Count - 1, runs.IndexOf(CType(_fin, W.Run)))
            Dim iSep = If(_sep Is Nothing, iEnd, runs.IndexOf(CType(_sep, W.Run)))
            If i0 < 0 OrElse iEnd < 0 OrElse iSep < 0 Then Return
            For k = i0 To iSep
                runs(k).Remove()
            Next
            If iEnd > iSep Then runs(iEnd).Remove()
        End Sub
    End Class

    Public Class FieldCollection
        Inherits ObjectModel.ReadOnlyCollection(Of Field)
        Friend Sub New(items As List(Of Field))
            MyBase.New(items)
        End Sub
    End Class
End Namespace
