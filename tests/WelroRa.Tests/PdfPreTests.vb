Imports System.IO
Imports System.Reflection
Imports System.Text
Imports WelroRa
Imports Xunit

''' <summary>
''' The PDF crop preview: Form1.BPdfPre opens FPre on a page of the chosen PDF, and a box dragged
''' over it sets Form1's crop margins.
''' </summary>
Public Class PdfPreTests
    Inherits Scratch

    ''' <summary>
    ''' Writes an A4 PDF of two pages: page 1 white with a small black box, page 2 all black.
    ''' </summary>
    Private Function MakePdf() As String
        Dim Pages = {"0 0 0 rg 100 600 100 100 re f", "0 0 0 rg 0 0 595 842 re f"}
        Dim Objs As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R 5 0 R] /Count 2 >>"}
        For i = 0 To 1
            Objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents " & (4 + 2 * i) & " 0 R >>")
            Objs.Add("<< /Length " & Pages(i).Length & " >>" & vbLf & "stream" & vbLf & Pages(i) & vbLf & "endstream")
        Next
        Dim Sb As New StringBuilder("%PDF-1.4" & vbLf), Offs As New List(Of Integer)
        For i = 0 To Objs.Count - 1
            Offs.Add(Sb.Length)
            Sb.Append(i + 1 & " 0 obj" & vbLf & Objs(i) & vbLf & "endobj" & vbLf)
        Next
        Dim XRef = Sb.Length
        Sb.Append("xref" & vbLf & "0 " & Objs.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
        For Each O In Offs
            Sb.Append(O.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        Sb.Append("trailer" & vbLf & "<< /Size " & Objs.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & XRef & vbLf & "%%EOF" & vbLf)
        Dim P = Path.Combine(Dir, "doc.pdf")
        File.WriteAllText(P, Sb.ToString(), Encoding.ASCII)
        Return P
    End Function

    ''' <summary>Lists the PDF in Form1, asks for page Page and clicks BPdfPre.</summary>
    Private Sub OpenPreview(ByVal Page As Integer)
        Dim Pdf = MakePdf()
        OnUi(Sub()
                 Fm.Form1.Show()
                 Fm.Form1.ListBox1.Items.Add(Pdf)
                 Fm.Form1.ListBox1.SelectedIndex = 0
                 Fm.Form1.NPdfPrePage.Value = Page
                 Fm.Form1.BPdfPre.PerformClick()
                 Pump(300)
             End Sub)
    End Sub

    ''' <summary>Raises PictureBox1's mouse handler Name in FPre with the left button at X, Y.</summary>
    Private Shared Sub Mouse(ByVal Name As String, ByVal X As Integer, ByVal Y As Integer)
        GetType(FPre).GetMethod("PictureBox1_" & Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Fm.FPre, {Fm.FPre.PictureBox1, New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    <Fact>
    Public Sub BPdfPre_ShowsChosenPageFittedToScreen()
        OpenPreview(2)
        OnUi(Sub()
                 Assert.False(Fm.Form1.NPdfPrePage.Enabled)
                 Assert.True(Fm.FPre.Visible)
                 Dim Pic = Fm.FPre.PictureBox1
                 Assert.NotNull(Pic.Image)
                 ' The A4 page keeps its aspect and fills 80% of the screen in one direction.
                 Assert.InRange(Pic.Width, 1, ScreenW * 0.8 + 1)
                 Assert.InRange(Pic.Height, 1, ScreenH * 0.8 + 1)
                 Assert.True(Math.Abs(Pic.Width - ScreenW * 0.8) <= 1 OrElse Math.Abs(Pic.Height - ScreenH * 0.8) <= 1)
                 Assert.InRange(Pic.Width / Pic.Height, 595 / 842 - 0.02, 595 / 842 + 0.02)
                 ' Page 2 is the black one, and the window shows all of it: its client area holds the
                 ' whole picture, and the screen is dark at the picture's middle.
                 Assert.True(CType(Pic.Image, Bitmap).GetPixel(Pic.Width \ 2, Pic.Height \ 2).GetBrightness() < 0.2)
                 Assert.True(Fm.FPre.ClientRectangle.Contains(Pic.Bounds))
                 Using Shot As New Bitmap(1, 1)
                     Using G = Graphics.FromImage(Shot)
                         G.CopyFromScreen(Pic.PointToScreen(New Point(Pic.Width \ 2, Pic.Height \ 2)), Point.Empty, Shot.Size)
                     End Using
                     Assert.True(Shot.GetPixel(0, 0).GetBrightness() < 0.2)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub DraggedBox_SetsCropPercentages_InEitherDirection()
        OpenPreview(1)
        OnUi(Sub()
                 Dim W = Fm.FPre.PictureBox1.Width, H = Fm.FPre.PictureBox1.Height
                 Dim F = Fm.Form1
                 ' Up and left: from three quarters in to a fifth.
                 Mouse("MouseDown", W * 3 \ 4, H * 3 \ 4)
                 Mouse("MouseMove", W \ 5, H \ 5)
                 Mouse("MouseUp", W \ 5, H \ 5)
                 Assert.Equal({20D, 20D, 25D, 25D}, {F.NPdfCutLeft.Value, F.NPdfCutTop.Value, F.NPdfCutRight.Value, F.NPdfCutBottom.Value})
                 ' Down and right: from a quarter in to the middle.
                 Mouse("MouseDown", W \ 4, H \ 10)
                 Mouse("MouseMove", W \ 2, H \ 2)
                 Mouse("MouseUp", W \ 2, H \ 2)
                 Assert.Equal({25D, 10D, 50D, 50D}, {F.NPdfCutLeft.Value, F.NPdfCutTop.Value, F.NPdfCutRight.Value, F.NPdfCutBottom.Value})
                 Assert.NotNull(Fm.FPre.LPre.Image)
             End Sub)
    End Sub

    <Fact>
    Public Sub ClosingFPre_RefusedWhileRunning_ElseEnablesPrePage()
        OpenPreview(1)
        OnUi(Sub()
                 Fm.Form1.BCmdDo.Enabled = False
                 Fm.FPre.Close()
                 Assert.True(Fm.FPre.Visible)
                 Assert.False(Fm.Form1.NPdfPrePage.Enabled)
                 Fm.Form1.BCmdDo.Enabled = True
                 Fm.FPre.Close()
                 Assert.True(Fm.Form1.NPdfPrePage.Enabled)
             End Sub)
    End Sub
End Class
