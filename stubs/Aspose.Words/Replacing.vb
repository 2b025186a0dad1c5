' Replacement for Aspose.Words written for this project: the members its callers use, handing the work
' on to DocumentFormat.OpenXml. Only Office Open XML (.docx/.docm/.dotx/.dotm) is handled: the legacy
' binary .doc format is not supported (loading a non-OOXML file, or Save with SaveFormat.Doc, throws).
Imports System.Text.RegularExpressions
Imports DocumentFormat.OpenXml
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Replacing
    Public Enum FindReplaceDirection
        Forward = 0
        Backward = 1
    End Enum

    Public Enum ReplaceAction
        Replace = 0
        Skip = 1
        [Stop] = 2
    End Enum

    Public Interface IReplacingCallback
        Function Replacing(args As ReplacingArgs) As ReplaceAction
    End Interface

    Public Class ReplacingArgs
        Friend Sub New(node As Node, offset As Integer, m As Match, replacement As String)
            MatchNode = node : MatchOffset = offset : Match = m : Me.Replacement = replacement
        End Sub
        ' The run in which the match starts, and where in its text.
        Public ReadOnly Property MatchNode As Node
        Public ReadOnly Property MatchOffset As Integer
        Public ReadOnly Property Match As Match
        Public Property Replacement As String
    End Class

    Public Class FindReplaceOptions
        Public Property Direction As FindReplaceDirection
        Public Property MatchCase As Boolean
        Public Property FindWholeWordsOnly As Boolean
        Public Property ReplacingCallback As IReplacingCallback
    End Class

    ' Matches in the text of each run container (paragraph, hyperlink...), so a match may span
    ' several runs; each is replaced, or handed to the callback, front to back.
    Friend Module Engine
        Private Function Layout(c As OpenXmlElement, ByRef runs As List(Of W.Run), ByRef starts As List(Of Integer)) As String
            runs = c.Elements(Of W.Run)().ToList()
            starts = New List(Of Integer)
            Dim text = ""
            For Each r In runs
                starts.Add(text.Length)
                text &= Run.RunText(r)
            Next
            Return text
        End Function

        ' Index of the run holding character pos (strictly=True: pos not at its start).
        Private Function RunAt(runs As List(Of W.Run), starts As List(Of Integer), pos As Integer, strictly As Boolean) As Integer
            Return Enumerable.Range(0, runs.Count).Where(Function(i) If(strictly, starts(i) < pos, starts(i) <= pos) AndAlso
                pos < starts(i) + Run.RunText(runs(i)).Length).DefaultIfEmpty(-1).First()
        End Function

        Function Execute(doc As Document, roots As List(Of OpenXmlElement), rx As Regex, replacement As String, opt As FindReplaceOptions) As Integer
            Dim count = 0
            Dim containers = roots.SelectMany(Function(r) r.Descendants(Of W.Run)()).Select(Function(r) r.Parent).
                Where(Function(p) Not p.Ancestors().Any(Function(a) a.LocalName = "Fallback")).Distinct().ToList()
            For Each c In containers
                If c.Parent Is Nothing Then Continue For
                Dim runs As List(Of W.Run) = Nothing, starts As List(Of Integer) = Nothing
                Dim ms = rx.Matches(Layout(c, runs, starts)).Cast(Of Match)().Where(Function(x) x.Length > 0).ToList()
                ' Split runs where matches end, so each later match starts in a run that the handling of
                ' an earlier one (here or in the callback) leaves alone.
                For Each m In ms
                    Layout(c, runs, starts)
                    Dim i = RunAt(runs, starts, m.Index + m.Length, True)
                    If i < 0 Then Continue For
                    Dim t = Run.RunText(runs(i)), cut = m.Index + m.Length - starts(i)
                    Dim after = CType(runs(i).CloneNode(True), W.Run)
                    Run.SetText(after, t.Substring(cut))
                    Run.SetText(runs(i), t.Substring(0, cut))
                    runs(i).InsertAfterSelf(after)
                Next
                Layout(c, runs, starts)
                Dim at = ms.Select(Function(m) RunAt(runs, starts, m.Index, False)).ToList()
                Dim firsts = at.Select(Function(i) runs(i)).ToList()
                For k = 0 To ms.Count - 1
                    Dim args As New ReplacingArgs(Node.Wrap(doc, firsts(k)), ms(k).Index - starts(at(k)), ms(k), replacement)
                    Dim act = If(opt.ReplacingCallback Is Nothing, ReplaceAction.Replace, opt.ReplacingCallback.Replacing(args))
                    If act = ReplaceAction.Stop Then Return count
                    If act = ReplaceAction.Replace Then
                        Put(firsts(k), args.MatchOffset, ms(k).Length, If(args.Replacement, ""))
                        count += 1
                    End If
                Next
            Next
            Return count
        End Function

        ' Writes repl over len characters from offset off of run r and the runs after it.
        Private Sub Put(r As W.Run, off As Integer, len As Integer, repl As String)
            Dim t = Run.RunText(r)
            Dim left = off + len - t.Length
            Run.SetText(r, t.Substring(0, off) & repl & If(left < 0, t.Substring(off + len), ""))
            Dim nx = r.NextSibling()
            While left > 0 AndAlso nx IsNot Nothing
                If TypeOf nx Is W.Run Then
                    t = Run.RunText(nx)
                    Dim cut = System.Math.Min(left, t.Length)
                    Run.SetText(nx, t.Substring(cut))
                    left -= cut
                End If
                nx = nx.NextSibling()
            End While
        End Sub
    End Module
End Namespace
