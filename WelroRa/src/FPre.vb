' Shows one page of a PDF from the main form's list as a picture and lets the user drag a
' rectangle over it to choose crop margins. Changing the page number renders that page to a JPEG
' file in the application folder, shrinks it to fit the screen, loads it into PictureBox1 and
' resizes the form to match. A left-button drag moves and sizes LPre, which shows a copy of the
' part of the page under it. Releasing the button writes the four margins to Form1 as percentages.
' When Form1's command button is disabled, the form serves a manual step: the page box is hidden
' and BManNext ends that step.
Imports System.Windows.Forms
Imports System.Drawing


Public Class FPre
    Dim OldX As Integer
    Dim OldY As Integer
    ''' <summary>
    ''' Press point of the current drag. It stays fixed while the mouse moves, so the box can grow
    ''' to either side of it.
    ''' </summary>
    Dim spx As Integer
    Dim spy As Integer

    Private Sub FPre_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' LPre.Tag is Nothing only until the first activation, so PictureBox1 is added to LPre's
        ' container once here.
        If LPre.Tag Is Nothing Then
            On Error Resume Next
            LPre.Container.Add(Me.PictureBox1)
            LPre.Tag = 1
        End If
    End Sub

    Private Sub FPre_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is allowed only while Form1's command button is enabled; otherwise the close is
        ' cancelled with a beep. A close that goes ahead enables the main form's preview page box
        ' again.
        If Form1.BCmdDo.Enabled Then
            Form1.NPdfPrePage.Enabled = True
        Else
            e.Cancel = True
            Beep()
        End If
    End Sub

    Private Sub FPre_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The box's back colour is also the form's transparency key, so parts of the form in that
        ' colour are drawn see-through.
        LPre.BackColor = Color.Transparent
        Me.TransparencyKey = LPre.BackColor
        LPre.Visible = False
        NPage.Value = Form1.NPdfPrePage.Value
        On Error Resume Next
        LPre.Container.Add(Me.PictureBox1)
        ' With the command button disabled, BManNext replaces the page number box, so the page
        ' can't be changed during the manual step.
        If Form1.BCmdDo.Enabled = False Then
            BManNext.Visible = True
            NPage.Visible = False
        End If
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        OldX = e.X
        OldY = e.Y
        spx = e.X
        spy = e.Y
        ' The box starts at the press point; MouseMove measures its size from there.
        If e.Button = Windows.Forms.MouseButtons.Left Then LPre.Location = New Point(e.X, e.Y) : LPre.Visible = True


    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        Dim canvas2 As Bitmap

        ' Only left-button drags resize the box. The branches place it by where the pointer is
        ' relative to the press point. Right of or below that point, the box grows from it. Left
        ' of or above it, Left or Top moves to the pointer and the size is measured back to spx or
        ' spy. Example: a press at (100,100) with the pointer at (60,150) gives Left 60, width 40
        ' and height 50.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            LPre.Visible = True
            If e.Y >= spy Then
                If e.X >= spx Then
                    ' With On Error Resume Next, a failing size assignment is skipped instead of
                    ' stopping the drag.
                    On Error Resume Next
                    LPre.Width = e.X - LPre.Left
                    On Error Resume Next
                    LPre.Height = e.Y - LPre.Top
                Else
                    LPre.Left = e.X
                    On Error Resume Next
                    LPre.Width = spx - e.X
                    On Error Resume Next
                    LPre.Height = e.Y - LPre.Top
                End If
            Else
                If e.X >= spx Then
                    LPre.Top = e.Y
                    On Error Resume Next
                    LPre.Width = e.X - spx
                    On Error Resume Next
                    LPre.Height = spy - e.Y
                Else
                    LPre.Top = e.Y
                    LPre.Left = e.X
                    On Error Resume Next
                    LPre.Width = spx - e.X
                    On Error Resume Next
                    LPre.Height = spy - e.Y
                End If
            End If

            On Error Resume Next
            '//可选步骤，检查拖拽后Panel是否超出PictureBox范围，超出则将其设定在范围内。本例演示时不用，故未写入
            Dim rect As New Rectangle(LPre.Left, LPre.Top, LPre.Width, LPre.Height) '//定义源矩形
            Dim photo As Object '//原图片
            On Error Resume Next
            ' The part of the page under the box is copied into a new bitmap of the box's size. If
            ' that bitmap can't be created, Err.Number is non-zero and the preview is left as it
            ' was.
            photo = PictureBox1.Image.Clone()

            On Error Resume Next 'canvas2已用过，故再次New新的，会造成内存堆积
            canvas2 = New Bitmap(rect.Width, rect.Height)
            If Err.Number = 0 Then
                On Error Resume Next
                Dim graphic2 As Graphics = Graphics.FromImage(canvas2)
                On Error Resume Next
                ' The source rectangle is drawn onto the whole canvas at 1:1, since both have
                ' rect's size.
                graphic2.DrawImage(photo, New Rectangle(0, 0, rect.Width, rect.Height), rect, GraphicsUnit.Pixel)

                On Error Resume Next
                ' The previous preview is released before the new one replaces it.
                LPre.Image.Dispose()
                ' The box gets a clone, so canvas2 can be disposed at once while the box keeps its
                ' own copy.
                LPre.Image = canvas2.Clone
                canvas2.Dispose()
                canvas2 = Nothing
                LPre.Refresh()
                graphic2.Dispose()
                graphic2 = Nothing
            End If
            photo.Dispose()
            photo = Nothing
        End If

    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim canvas2 As Bitmap
        If e.Button = Windows.Forms.MouseButtons.Left Then
            On Error Resume Next
            ' Each margin is the gap between the box and that edge, as a whole-number percent of
            ' the picture's size. Example: a 300×400 box at (60,80) on a 600×800 picture gives
            ' left 10, top 10, right 40 and bottom 40.
            Form1.NPdfCutLeft.Value = Math.Round(100 * LPre.Location.X / PictureBox1.Width, 0)
            On Error Resume Next
            Form1.NPdfCutTop.Value = Math.Round(100 * LPre.Location.Y / PictureBox1.Height, 0)
            Form1.NPdfCutRight.Value = Math.Round(100 * (PictureBox1.Width - LPre.Location.X - LPre.Width) / PictureBox1.Width, 0)
            On Error Resume Next
            Form1.NPdfCutBottom.Value = Math.Round(100 * (PictureBox1.Height - LPre.Location.Y - LPre.Height) / PictureBox1.Height, 0)

            On Error Resume Next
            '//可选步骤，检查拖拽后Panel是否超出PictureBox范围，超出则将其设定在范围内。本例演示时不用，故未写入
            Dim rect As New Rectangle(LPre.Left, LPre.Top, LPre.Width, LPre.Height) '//定义源矩形
            Dim photo As Object '//原图片
            ' The same copy as in MouseMove redraws the preview for the final box.
            photo = PictureBox1.Image.Clone()

            'canvas2已用过，故再次New新的，否则报异常
            On Error Resume Next
            canvas2 = New Bitmap(rect.Width, rect.Height)
            If Err.Number = 0 Then
                Dim graphic2 As Graphics = Graphics.FromImage(canvas2)
                graphic2.DrawImage(photo, New Rectangle(0, 0, rect.Width, rect.Height), rect, GraphicsUnit.Pixel)

                LPre.Image.Dispose()
                LPre.Image = canvas2.Clone
                canvas2.Dispose()
                canvas2 = Nothing
                LPre.Refresh()
                graphic2.Dispose()
                graphic2 = Nothing
            End If
            photo.Dispose()
            photo = Nothing
            ' In the manual step, the button moves to the point where the drag ended.
            If BManNext.Visible Then BManNext.Location = New Point(e.X, e.Y)
        End If
    End Sub

    Private Sub NPage_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NPage.ValueChanged
        Dim canvas2 As Bitmap
        ' Rendering runs only while the form is shown.
        If Me.Visible = False Then Exit Sub
        Dim sfile As String
        ' The selected list index passes through sfile. With no selection (−1) the first item is
        ' used, and the item text then serves as the PDF path.
        sfile = Form1.ListBox1.SelectedIndex
        Dim Aspose_pdf_JpegDevice As Aspose.Pdf.Devices.JpegDevice
        ' The page box stays disabled while a page renders, so changes can't start a second
        ' render. Both exits below enable it again.
        NPage.Enabled = False
        If sfile < 0 Then sfile = 0
        sfile = Form1.ListBox1.Items(sfile)
        ' Pages are rendered at resolution 98 with JPEG quality 80.
        Dim res As New Aspose.Pdf.Devices.Resolution(98)
        Aspose_pdf_JpegDevice = New Aspose.Pdf.Devices.JpegDevice(res, 80)
        On Error Resume Next
        Dim n_pdfinputfile As New Aspose.Pdf.Document(sfile)
        Dim ii As Integer
        ii = Convert.ToInt32(NPage.Value)
        ' The requested page is clamped to 1 through the page count, so a number past the end
        ' shows the last page.
        If ii < 1 Then ii = 1
        If ii > n_pdfinputfile.Pages.Count Then ii = n_pdfinputfile.Pages.Count
        Dim pdfpage As Aspose.Pdf.Page = n_pdfinputfile.Pages(ii)

        On Error Resume Next
        ' The old file is deleted first, so the Dir check below finds a file only if this render
        ' wrote one. Otherwise it beeps and stops.
        Kill(AppPath & "\Tmp.jpeg")
        LPre.Visible = False
        On Error Resume Next
        pdfpage.SendTo(Aspose_pdf_JpegDevice, AppPath & "\Tmp.jpeg")
        n_pdfinputfile.Dispose()

        If Dir(AppPath & "\Tmp.jpeg") = "" Then
            NPage.Enabled = True
            Beep()
            Exit Sub
        End If
        On Error Resume Next
        LPre.Image.Dispose()
        On Error Resume Next
        LPre.Image = Nothing
        LPre.Refresh()
        My.Application.DoEvents()
        Dim wid, hei, wid2, hei2 As Integer
        Dim wid1 As Double
        Dim Img4 As Drawing.Bitmap
        wid1 = 1
        On Error Resume Next
        GetWidHeight(AppPath & "\Tmp.jpeg", wid, hei)
        ' When GetWidHeight leaves the width at zero, the size is read by opening the JPEG itself.
        ' In both branches the picture keeps its aspect ratio, and neither side may exceed 80% of
        ' the screen. ImgZoomRate is rendered width divided by shown width.
        If wid = 0 Then
            Img4 = New Bitmap(AppPath & "\Tmp.jpeg")
            wid = Img4.Width
            hei = Img4.Height
            ' Released at once, so that the zoom below can overwrite the file.
            Img4.Dispose()
            wid2 = wid
            hei2 = hei
            wid1 = wid / hei
            ' Example: a 1000×1400 page on a 1920×1080 screen. The width stays under 1536, the
            ' height is cut to 864, the width becomes 617, and ImgZoomRate is about 1.62.
            If wid > ScreenW * 0.8 Then
                wid = ScreenW * 0.8
                hei = wid / wid1
            End If
            If hei > ScreenH * 0.8 Then
                hei = ScreenH * 0.8
                wid = hei * wid1
            End If
            ImgZoomRate = wid2 / wid
            Form1.ChBackTouM.Checked = True
            Form1.ChBackXLs.Checked = True
            ' The scaled picture is written back over Tmp.jpeg, which is both source and target
            ' here.
            Form1.VBNetPicZoom(AppPath & "\Tmp.jpeg", wid, hei, AppPath & "\Tmp.jpeg", False, False, PictureBox1, False, False)
        Else
            wid2 = wid
            hei2 = hei
            wid1 = wid / hei
            If wid > ScreenW * 0.8 Then
                wid = ScreenW * 0.8
                hei = wid / wid1
            End If
            If hei > ScreenH * 0.8 Then
                hei = ScreenH * 0.8
                wid = hei * wid1
            End If
            ImgZoomRate = wid2 / wid
            ' ZoomPic likewise gets Tmp.jpeg as both source and target.
            ZoomPic(AppPath & "\Tmp.jpeg", AppPath & "\Tmp.jpeg", wid, hei)
        End If
        On Error Resume Next
        ' Load reads the picture before it returns (ImageLocation would load it in the background and
        ' leave the loading picture's size to the lines below).
        PictureBox1.Load(IO.Path.GetFullPath(AppPath & "\Tmp.jpeg"))
        PictureBox1.Refresh()
        ' The form is resized so that its client area holds the whole picture.
        Me.ClientSize = New Size(PictureBox1.Right, PictureBox1.Bottom)
        My.Application.DoEvents()
        LPre.Image.Dispose()
        LPre.Image = Nothing
        My.Application.DoEvents()
        ' The box keeps its last position and size across page changes, and its preview is recut
        ' from the new page. This way the chosen area can be checked on every page.
        Dim rect As New Rectangle(LPre.Left, LPre.Top, LPre.Width, LPre.Height) '//定义源矩形
        Dim photo As Object '//原图片
        photo = PictureBox1.Image.Clone()

        'canvas2已用过，故再次New新的，否则报异常
        On Error Resume Next
        canvas2 = New Bitmap(rect.Width, rect.Height)
        If Err.Number = 0 Then
            Dim graphic2 As Graphics = Graphics.FromImage(canvas2)
            graphic2.DrawImage(photo, New Rectangle(0, 0, rect.Width, rect.Height), rect, GraphicsUnit.Pixel)

            ' No old image is disposed here, because the box's image was already released and
            ' cleared above.
            LPre.Image = canvas2.Clone
            canvas2.Dispose()
            canvas2 = Nothing
            LPre.Refresh()
            graphic2.Dispose()
            graphic2 = Nothing
        End If
        photo.Dispose()
        photo = Nothing
        NPage.Enabled = True
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
    End Sub


    Private Sub BManNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BManNext.Click
        ' ManNextDoDone is raised for code outside this form to read, and the button and box are
        ' hidden.
        ManNextDoDone = True
        BManNext.Visible = False
        LPre.Visible = False
    End Sub
End Class
