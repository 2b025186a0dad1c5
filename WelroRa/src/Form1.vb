Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' TV holds "version|release date"; the release date is the version date of the registration.
        Dim RelDate As Date = CDate(Split(TV.Text, "|")(1))
        VerYear = RelDate.Year
        VerMonth = RelDate.Month
        VerDay = RelDate.Day
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CloseAll = True
    End Sub

    ' FLogin and FReg dispose themselves when they are done, which ends ShowDialog with
    ' ObjectDisposedException under Mono.
    Private Sub BLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BLogin.Click
        Try
            FLogin.ShowDialog(Me)
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub LReg_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LReg.DoubleClick
        Try
            FReg.ShowDialog(Me)
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub LAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LAbout.Click
        FAbout.ShowDialog(Me)
    End Sub

    Private Sub BAddFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAddFiles.Click
        If FO.ShowDialog() = DialogResult.OK Then ListBox1.Items.AddRange(FO.FileNames)
    End Sub

    Private Sub BPdfPre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BPdfPre.Click
        If ListBox1.Items.Count = 0 Then
            Beep()
            Exit Sub
        End If
        NPdfPrePage.Enabled = False
        FPre.Show(Me)
        ' FPre renders when its page number changes while it is visible.
        FPre.NPage.UpButton()
        FPre.NPage.Value = NPdfPrePage.Value
    End Sub

    Private Sub BMoveDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BMoveDir.Click
        If FD.ShowDialog() = DialogResult.OK Then LMoveDir.Text = FD.SelectedPath
    End Sub

    Private Sub BMoveFrom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BMoveFrom.Click
        If LMoveDir.Text = "" OrElse FD.ShowDialog() <> DialogResult.OK Then
            Beep()
            Exit Sub
        End If
        MoveDirFiles(FD.SelectedPath)
    End Sub

    ''' <summary>
    ''' Moves every file under SrcDir, subfolders included, into LMoveDir under the same relative
    ''' path. A file whose relative path is already taken there stays and is listed in FFileMove.
    ''' </summary>
    Sub MoveDirFiles(ByVal SrcDir As String)
        Dim RelPath, DstFile As String
        For Each SrcFile As String In IO.Directory.GetFiles(SrcDir, "*", IO.SearchOption.AllDirectories)
            RelPath = SrcFile.Substring(SrcDir.TrimEnd("\"c, "/"c).Length + 1)
            DstFile = IO.Path.Combine(LMoveDir.Text, RelPath)
            If IO.File.Exists(DstFile) Then
                FFileMove.ChMoveFile.Items.Add(DstFile)
                FFileMove.ListBox1.Items.Add(FileLen(SrcFile))
                FFileMove.ListBox2.Items.Add(FileDateTime(SrcFile))
                FFileMove.ListBox3.Items.Add(FileLen(DstFile))
                FFileMove.ListBox4.Items.Add(RelPath)
            Else
                MoveFile(SrcFile, DstFile)
            End If
        Next
        If FFileMove.ChMoveFile.Items.Count = 0 Then Exit Sub
        FFileMove.Tag = SrcDir
        DupOk = True
        FFileMove.LNum.Text = "同名文件数：" & FFileMove.ChMoveFile.Items.Count
        Me.Hide()
        FFileMove.Show()
    End Sub

    ''' <summary>
    ''' Params is "url|path": downloads url to path, True when the file came.
    ''' </summary>
    Public Function FileDonwloadParams(ByVal Params As String, ByVal Title As String, ByVal ParamArray Options() As Object) As Boolean
        Dim UrlPath() As String = Split(Params, "|")
        Return mDownloadFile(UrlPath(0), UrlPath(1))
    End Function

    ''' <summary>
    ''' Saves SrcFile zoomed to W by H as DstFile.
    ''' </summary>
    Public Sub VBNetPicZoom(ByVal SrcFile As String, ByVal W As Integer, ByVal H As Integer, ByVal DstFile As String, ByVal ParamArray Options() As Object)
        ZoomPic(SrcFile, DstFile, W, H)
    End Sub
End Class
