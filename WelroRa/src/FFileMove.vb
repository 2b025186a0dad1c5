' Lets the user act on a list of duplicate files shown in the checked list ChMoveFile, whose rows
' line up with ListBox1 to ListBox4; ListBox4 holds each file's path relative to the folder kept
' in the form's Tag. Viewing opens the selected row's ChMoveFile entry and its ListBox4 file, each
' through ShellExecute with a Process fallback kept in Proc and Proc2. Processing walks the
' checked rows, or all rows when ChAll is set, and moves each file into Form1.LMoveDir under a
' numbered name, deletes it, or sends it to the recycle bin. A row is removed through RemoveRow
' after a move, and after a delete only when it succeeded. Selection and check state are mirrored
' to the side lists, and closing the form kills both viewer processes and shows Form1 again.
Imports System.IO

Public Class FFileMove
    Dim Path As String

    Private Sub BView_Click(sender As Object, e As EventArgs) Handles BView.Click
        Dim SelAddress As Long = ChMoveFile.SelectedIndex
        ' Nothing is opened unless DupOk is True, the list has rows and one is selected; otherwise
        ' it only beeps.
        If DupOk = False Or ChMoveFile.Items.Count = 0 Or SelAddress < 0 Then
            Beep()
            Exit Sub
        End If
        DupPath = Me.Tag
        Dim ret As Long
        Dim f As String = ChMoveFile.Items(SelAddress)
        ' The ChMoveFile entry opens with DupPath as working directory; any return other than 42
        ' falls back to starting it as Proc, after killing whatever Proc ran before.
        ret = ShellExecute(0&, "open", ChMoveFile.Items(SelAddress), vbNullString, DupPath, 1&)
        DupPath = Me.Tag
        If ret <> 42 Then
            On Error Resume Next
            Proc.Kill()
            Proc = New Process
            On Error Resume Next
            Proc.StartInfo.FileName = f
            Proc.StartInfo.WorkingDirectory = DupPath
            Proc.Start()
        End If
        DupPath = Me.Tag
        ' The same row's ListBox4 entry opens second with its own fallback Proc2, so both entries
        ' of a row can be viewed side by side.
        ret = ShellExecute(0&, "open", ListBox4.Items(SelAddress), vbNullString, DupPath, 1&)
        DupPath = Me.Tag
        If ret <> 42 Then
            On Error Resume Next
            Proc2.Kill()
            Proc2 = New Process
            On Error Resume Next
            Proc2.StartInfo.FileName = ListBox4.Items(SelAddress)
            Proc2.StartInfo.WorkingDirectory = DupPath
            Proc2.Start()
        End If

    End Sub
    ''' <summary>
    ''' Proc and Proc2 keep the last fallback viewer of each list, so a later view or closing the
    ''' form can kill it.
    ''' </summary>
    Dim Proc As New Process
    Dim Proc2 As New Process
    Private Sub BMoveFile_Click(sender As Object, e As EventArgs) Handles BMoveFile.Click
        Dim FilePath, DirPath As String
        Dim i As Integer
        Dim j As Integer = 0
        Dim Ext As String
        If DupOk = False Or ChMoveFile.Items.Count = 0 Then
            Beep()
            Exit Sub
        End If
        ' Controls stay disabled for the whole loop because the DoEvents calls let clicks reach
        ' the form while files are processed.
        BMoveFile.Enabled = False
        BView.Enabled = False
        ChAll.Enabled = False
        RDel.Enabled = False
        RDelToBin.Enabled = False
        RMove.Enabled = False
        BMoveFile.Enabled = False
        DupPath = Me.Tag
100:
        ' Rows are walked backwards because RemoveRow(i) shifts only later rows, and it removes the
        ' row from every list, so lower indexes in ChMoveFile still match ListBox4.
        For i = ChMoveFile.Items.Count - 1 To 0 Step -1
            ' Selecting the row makes SelectedIndexChanged highlight the same row in the side
            ' lists, showing progress.
            ChMoveFile.SelectedIndex = i
            If ChAll.Checked = True Or ChMoveFile.GetItemCheckState(i) = CheckState.Checked Then
                '选中
                '取出路径和文件名
                FilePath = ListBox4.Items(i).ToString
                Dim Sp As String = FilePath
                On Error Resume Next
                ' Sp is the full source path, built from DupPath and the relative path in
                ' ListBox4.
                Sp = DupPath & "\" & Sp
                If RMove.Checked = True Then
                    '移动
                    j = InStrRev(FilePath, ".", , CompareMethod.Binary)
                    ' A name without an extension gets an empty Ext.
                    If j = 0 Then j = Len(FilePath) + 1
                    Ext = Mid(FilePath, j)
                    ' For "b.txt", j is 2, Ext is ".txt" and the base is LMoveDir\b; if b(1).txt
                    ' already exists there, the loop moves on and the target becomes b(2).txt.
                    DirPath = Form1.LMoveDir.Text & "\" & Strings.Left(FilePath, j - 1)
                    j = 1
                    Do While Dir(DirPath & "(" & j & ")" & Ext, FileAttribute.Normal) <> ""
                        j = j + 1
                        My.Application.DoEvents()
                    Loop
                    ' The plain name is taken, so the file always gets the free suffix, (1) first.
                    If j > 0 Then
                        On Error Resume Next
                        MoveFile(Sp, DirPath & "(" & j & ")" & Ext)
                    Else
                        On Error Resume Next
                        MoveFile(Sp, DirPath & Ext)
                    End If
                    RemoveRow(i)
                    LST.Text = "状态：正在移动重复文件中..." & ChMoveFile.Items.Count
                ElseIf RDel.Checked = True Then
                    On Error Resume Next
                    Kill(Sp)
                    ' Only a Kill that raised no error removes the row, so files that could not be
                    ' deleted stay listed.
                    If Err.Number = 0 Then
                        RemoveRow(i)
                        LST.Text = "状态：正在删除重复文件中..." & ChMoveFile.Items.Count
                    End If
                Else
                    LST.Text = "状态：正在删除重复文件中..." & ChMoveFile.Items.Count
                    Dim Md As MsgBoxResult
200:
                    On Error Resume Next
                    My.Computer.FileSystem.DeleteFile(Sp, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.DoNothing)
                    ' Error 61 is treated as a full recycle bin: Retry jumps back to 200 and calls
                    ' DeleteFile again, while Cancel jumps to 300 and ends the whole loop, leaving
                    ' the remaining rows untouched.
                    If Err.Number = 61 Then
                        Md = MsgBox("系统回收站空间不足，请清理回收站后重试删除操作！", MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, "消息")
                        If Md = vbRetry Then
                            '重试
                            GoTo 200
                        Else
                            GoTo 300
                        End If
                    End If
                    ' As for Kill, a row is removed only when the file went to the recycle bin.
                    If Err.Number = 0 Then
                        RemoveRow(i)
                    End If
                End If
            End If
            My.Application.DoEvents()
        Next
300:
        ' Reached both after the last row and after a cancelled recycle-bin retry, and re-enables
        ' the controls disabled at the start.
        MsgBox("处理完毕！", vbInformation, "消息")
        BMoveFile.Enabled = True
        BView.Enabled = True
        ChAll.Enabled = True
        RDel.Enabled = True
        RDelToBin.Enabled = True
        RMove.Enabled = True
        BMoveFile.Enabled = True
    End Sub

    ''' <summary>
    ''' Removes row i from ChMoveFile and from the four side lists, so that they stay parallel.
    ''' </summary>
    Private Sub RemoveRow(ByVal i As Integer)
        ChMoveFile.Items.RemoveAt(i)
        ListBox1.Items.RemoveAt(i)
        ListBox2.Items.RemoveAt(i)
        ListBox3.Items.RemoveAt(i)
        ListBox4.Items.RemoveAt(i)
    End Sub

    Private Sub BSelect_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub ChMoveFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChMoveFile.SelectedIndexChanged
        ' ChMoveFile drives the selection and the four side lists follow its index, so they must
        ' hold as many rows as ChMoveFile.
        ListBox1.SelectedIndex = ChMoveFile.SelectedIndex
        ListBox2.SelectedIndex = ChMoveFile.SelectedIndex
        ListBox3.SelectedIndex = ChMoveFile.SelectedIndex
        ListBox4.SelectedIndex = ChMoveFile.SelectedIndex

    End Sub

    Private Sub FFileMove_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        On Error Resume Next
        ' Errors are ignored here because a viewer process may never have started or may already
        ' have exited.
        Proc2.Kill()
        On Error Resume Next
        Proc.Kill()
        Form1.Show()
    End Sub

    Private Sub FFileMove_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Path = Me.Tag
    End Sub

    Private Sub ChMoveFile_SelectedValueChanged(sender As Object, e As EventArgs) Handles ChMoveFile.SelectedValueChanged
        Dim SelAddress As Long = ChMoveFile.SelectedIndex
        On Error Resume Next
        ' ListBox4 takes over the row's check state, so a check made in ChMoveFile shows on its
        ' paired entry too.
        If SelAddress >= 0 Then ListBox4.SetItemCheckState(SelAddress, ChMoveFile.GetItemCheckState(SelAddress))
    End Sub
End Class
