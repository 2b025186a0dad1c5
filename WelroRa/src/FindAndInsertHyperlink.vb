Imports System.Collections.Generic
Imports Aspose.Words
''' <summary>
''' Replace callback. ReplaceType 0 inserts a hyperlink, 1 inserts the image at link, and 2 inserts
''' the document at link.
''' </summary>
Public Class FindAndInsertHyperlink

    Implements Aspose.Words.Replacing.IReplacingCallback
    Private linktext As String
    Private link As String
    ''' <summary>
    ''' link is the URL, the image path or the document path, depending on ReplaceType.
    ''' </summary>
    Public Sub New(text As String, link As String, Optional ByVal ReplaceType As Integer = 0)
        linktext = text
        Pic = link
        NewDoc = link
        Me.link = link
        Me.ReplaceType = ReplaceType
    End Sub
    Dim Pic As String = ""
    Dim NewDoc As String = ""
    Dim ReplaceType As Integer = 0
    ' <summary>
    ' This method is called during a replace operation when a match is found.
    ' </summary>
    Public Function Replacing(e As Aspose.Words.Replacing.ReplacingArgs) As Aspose.Words.Replacing.ReplaceAction Implements Aspose.Words.Replacing.IReplacingCallback.Replacing

        Dim runNode As Aspose.Words.Node = e.MatchNode

        ' We will use a document builder to insert the hyperlink.

        If builder Is Nothing Then builder = New Aspose.Words.DocumentBuilder(runNode.Document)

        ' Split the run at the start of the match.
        If e.MatchOffset > 0 Then runNode = SplitRun(runNode, e.MatchOffset)

        ' Extract the matched text in a new run and remove the match from the original run.
        Dim matchingNodes As System.Collections.ArrayList = New System.Collections.ArrayList()
        ' A match "abcdef" over runs "abc" and "defgh" takes "abc" whole, leaving 3. "defgh" is
        ' then split into "def", which is collected, and "gh".
        Dim remainingLength As Integer = e.Match.Value.Length
        Do While remainingLength > 0 AndAlso runNode IsNot Nothing AndAlso runNode.GetText().Length <= remainingLength
            matchingNodes.Add(runNode)
            remainingLength = remainingLength - runNode.GetText().Length
            ' Only Run siblings count toward the match length; other node types are skipped.
            Do
                ' Select next Run node.
                runNode = runNode.NextSibling
            Loop While runNode IsNot Nothing AndAlso runNode.NodeType <> NodeType.Run
        Loop

        If runNode IsNot Nothing AndAlso remainingLength > 0 Then
            SplitRun(runNode, remainingLength)
            matchingNodes.Add(runNode)
        End If

        ' Select the nodes that match the regular expression from the matched text collection
        Dim nodeRun As Aspose.Words.Run = DirectCast(matchingNodes(0), Aspose.Words.Run)
        ' Content is inserted before the first matched run, and the matched runs are removed
        ' afterwards.
        builder.MoveTo(nodeRun)

        If ReplaceType = 1 Then
            builder.CurrentNode.Range.Delete()
            builder.InsertImage(Pic)
        ElseIf ReplaceType = 2 Then
            builder.CurrentNode.Range.Delete()
            Dim InsertDoc As Aspose.Words.Document = New Aspose.Words.Document(NewDoc)
            ' KeepSourceFormatting keeps the inserted document's own styles.
            builder.InsertDocument(InsertDoc, Aspose.Words.ImportFormatMode.KeepSourceFormatting)
        Else
            builder.Font.Color = System.Drawing.Color.Blue
            builder.Font.Underline = Aspose.Words.Underline.[Single]
            builder.InsertHyperlink(linktext, link, False)
            ' The builder is shared across matches, so the blue underline must not carry into
            ' later insertions.
            builder.Font.ClearFormatting()
        End If


        ' Remove nodes that have been included in hyperlink replace string.
        For Each nodeRun In matchingNodes
            nodeRun.Remove()
        Next

        ' Signal to the replace engine to do nothing because we have already done all what we wanted.
        Return Aspose.Words.Replacing.ReplaceAction.Skip
    End Function

    ' <summary>
    ' Split the specified run node into two at the specified position. 
    ' Inserts the newly created run into the node tree after the original run.
    ' </summary>
    ' <returns>Returns newly created run.</returns>
    Private Shared Function SplitRun(run As Aspose.Words.Run, position As Integer) As Aspose.Words.Run
        ' The deep clone keeps the run's formatting. Splitting "Hello world" at 6 leaves "Hello "
        ' and returns "world".
        Dim afterRun As Aspose.Words.Run = TryCast(run.Clone(True), Aspose.Words.Run)
        afterRun.Text = run.Text.Substring(position)
        run.Text = run.Text.Substring(0, position)

        run.ParentNode.InsertAfter(afterRun, run)
        Return afterRun
    End Function


    Dim builder As Aspose.Words.DocumentBuilder
End Class
