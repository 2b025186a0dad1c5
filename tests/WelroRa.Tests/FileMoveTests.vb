Imports System.IO
Imports WelroRa
Imports Xunit

''' <summary>
''' Filing a folder into the folder of Form1.LMoveDir, and the same-name window FFileMove.
''' </summary>
Public Class FileMoveTests
    Inherits Scratch

    ''' <summary>
    ''' FileDir passes Src as the argument and Dst only through LMoveDir's text.
    ''' </summary>
    Private ReadOnly Src As String = Path.Combine(Dir, "src")
    Private ReadOnly Dst As String = Path.Combine(Dir, "dst")

    ''' <summary>
    ''' Source: a.txt and sub/b.txt, whose names the destination already holds, and c.txt and
    ''' new/e.txt, which it does not. Files the folder with Form1.MoveDirFiles.
    ''' </summary>
    Private Sub FileSource()
        Put("src/a.txt", "source a") : Put("src/sub/b.txt", "source b")
        Put("src/c.txt", "source c") : Put("src/new/e.txt", "source e")
        Put("dst/a.txt", "old a") : Put("dst/sub/b.txt", "old b")
        FileDir()
    End Sub

    ''' <summary>Files Src into Dst from the shown main window, as BMoveFrom does.</summary>
    Private Sub FileDir()
        OnUi(Sub()
                 Fm.Form1.Show()
                 ' MoveDirFiles takes the destination from this label, so it must be set before
                 ' the call.
                 Fm.Form1.LMoveDir.Text = Dst
                 Fm.Form1.MoveDirFiles(Src)
             End Sub)
    End Sub

    ''' <summary>Runs FFileMove's BMoveFile and answers its closing message.</summary>
    Private Sub ClickMove(ByVal Prepare As Action(Of FFileMove))
        OnUi(Sub()
                 ' Prepare runs before the click so that the options and checks are in place when
                 ' BMoveFile reads them.
                 Prepare(Fm.FFileMove)
                 Fm.FFileMove.BMoveFile.PerformClick()
             End Sub)
        Assert.Equal("处理完毕！", Ui.Messages.Last())
    End Sub

    <Fact>
    Public Sub MoveDirFiles_MovesNewFiles_ListsSameNamesInFFileMove()
        FileSource()
        ' New files, including those in new subfolders, are moved: they appear in Dst and leave
        ' Src.
        Assert.Equal("source c", File.ReadAllText(Path.Combine(Dst, "c.txt")))
        Assert.Equal("source e", File.ReadAllText(Path.Combine(Dst, "new", "e.txt")))
        Assert.False(File.Exists(Path.Combine(Src, "c.txt")))
        ' A name that exists on both sides is left where it is on both sides.
        Assert.Equal("old a", File.ReadAllText(Path.Combine(Dst, "a.txt")))
        Assert.Equal("source a", File.ReadAllText(Path.Combine(Src, "a.txt")))
        OnUi(Sub()
                 Dim F = Fm.FFileMove
                 Assert.Equal(2, F.ChMoveFile.Items.Count)
                 ' The lists are parallel by row: ListBox4 holds the relative path, ChMoveFile the
                 ' destination path, ListBox1 the source size, ListBox2 the source date and
                 ' ListBox3 the destination size.
                 For i = 0 To 1
                     Dim Rel = F.ListBox4.Items(i).ToString()
                     Assert.Equal(Path.Combine(Dst, Rel), F.ChMoveFile.Items(i).ToString())
                     Assert.Equal(FileLen(Path.Combine(Src, Rel)), CLng(F.ListBox1.Items(i)))
                     Assert.Equal(FileDateTime(Path.Combine(Src, Rel)), CDate(F.ListBox2.Items(i)))
                     Assert.Equal(FileLen(Path.Combine(Dst, Rel)), CLng(F.ListBox3.Items(i)))
                 Next
                 ' The names are sorted before comparing, since the row order follows directory
                 ' enumeration.
                 Assert.Equal({"a.txt", Path.Combine("sub", "b.txt")}, F.ListBox4.Items.Cast(Of Object).Select(Function(o) o.ToString()).OrderBy(Function(s) s).ToArray())
                 Assert.Equal(Src, F.Tag)
                 Assert.True(DupOk)
                 ' LNum shows the count of same-name files, here 2.
                 Assert.Contains("2", F.LNum.Text)
                 ' While FFileMove handles the same names, the main window is hidden.
                 Assert.False(Fm.Form1.Visible)
                 Assert.True(F.Visible)
             End Sub)
    End Sub

    <Fact>
    Public Sub MoveDirFiles_WithoutSameNames_StaysInMainWindow()
        Put("src/c.txt", "source c")
        Directory.CreateDirectory(Dst)
        FileDir()
        OnUi(Sub()
                 Assert.True(File.Exists(Path.Combine(Dst, "c.txt")))
                 Assert.True(Fm.Form1.Visible)
                 Assert.False(DupOk)
                 ' With nothing to resolve, no FFileMove window is opened at all; it is looked up
                 ' by name among the open forms.
                 Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Name = "FFileMove"))
             End Sub)
    End Sub

    <Fact>
    Public Sub BMoveFile_Move_TakesFirstFreeNumberSuffix()
        FileSource()
        ' Since "a(1)" is taken, the first free suffix for a.txt is (2).
        Put("dst/a(1).txt", "taken")
        ClickMove(Sub(F)
                      F.RMove.Checked = True
                      F.ChAll.Checked = True
                  End Sub)
        Assert.Equal("source a", File.ReadAllText(Path.Combine(Dst, "a(2).txt")))
        Assert.Equal("taken", File.ReadAllText(Path.Combine(Dst, "a(1).txt")))
        ' Only b.txt exists in sub, so (1) is free there.
        Assert.Equal("source b", File.ReadAllText(Path.Combine(Dst, "sub", "b(1).txt")))
        Assert.Equal("old a", File.ReadAllText(Path.Combine(Dst, "a.txt")))
        ' Every checked row is moved, which leaves Src with no files.
        Assert.Empty(Directory.GetFiles(Src, "*", SearchOption.AllDirectories))
        OnUi(Sub() Assert.Equal(0, Fm.FFileMove.ChMoveFile.Items.Count))
    End Sub

    <Fact>
    Public Sub BMoveFile_Delete_OnlyCheckedRows()
        FileSource()
        Dim Row As Integer
        ClickMove(Sub(F)
                      F.RDel.Checked = True
                      ' The row is found by name, since the row order is not fixed.
                      Row = F.ListBox4.Items.IndexOf("a.txt")
                      F.ChMoveFile.SetItemChecked(Row, True)
                  End Sub)
        Assert.False(File.Exists(Path.Combine(Src, "a.txt")))
        Assert.True(File.Exists(Path.Combine(Src, "sub", "b.txt")))
        Assert.True(File.Exists(Path.Combine(Dst, "a.txt")))
        ' The side lists lose the same row, so the row left still names b.txt in ListBox4.
        OnUi(Sub()
                 ' Only b's row remains in ChMoveFile.
                 Assert.Equal({Path.Combine(Dst, "sub", "b.txt")}, Fm.FFileMove.ChMoveFile.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
                 Assert.Equal({Path.Combine("sub", "b.txt")}, Fm.FFileMove.ListBox4.Items.Cast(Of Object).Select(Function(o) o.ToString()).ToArray())
             End Sub)
    End Sub

    <Fact>
    Public Sub BMoveFile_DeleteToRecycleBin_RemovesSourceFiles()
        FileSource()
        ClickMove(Sub(F)
                      ' This asserts that deleting to the recycle bin is the default choice.
                      Assert.True(F.RDelToBin.Checked)
                      F.ChAll.Checked = True
                  End Sub)
        Assert.Empty(Directory.GetFiles(Src, "*", SearchOption.AllDirectories))
        ' Destination files are never touched when source files are deleted.
        Assert.Equal("old a", File.ReadAllText(Path.Combine(Dst, "a.txt")))
        Assert.Equal("old b", File.ReadAllText(Path.Combine(Dst, "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub BView_OpensExistingAndSourceFile()
        ' Executable scripts as the same-name pair: opening one leaves a mark beside it.
        Const Script = "#!/bin/sh" & vbLf & "touch ""$(dirname ""$0"")/opened""" & vbLf
        Put("src/v.sh", Script) : Put("dst/v.sh", Script)
        For Each P In {"src/v.sh", "dst/v.sh"}
            ' The scripts need the execute bit so that opening them runs them.
            Process.Start("chmod", "+x " & Path.Combine(Dir, P)).WaitForExit()
        Next
        FileDir()
        OnUi(Sub()
                 ' v.sh is the only same-name file, so it is row 0.
                 Fm.FFileMove.ChMoveFile.SelectedIndex = 0
                 Fm.FFileMove.BView.PerformClick()
             End Sub)
        Dim Until = Now.AddSeconds(5)
        ' Each script leaves its mark in its own folder, so the two files show which of the pair
        ' was opened; the loop waits up to 5 seconds for both.
        Do Until (File.Exists(Path.Combine(Src, "opened")) AndAlso File.Exists(Path.Combine(Dst, "opened"))) OrElse Now > Until
            Threading.Thread.Sleep(100)
        Loop
        Assert.True(File.Exists(Path.Combine(Dst, "opened")), "existing file opened")
        Assert.True(File.Exists(Path.Combine(Src, "opened")), "source file opened")
    End Sub
End Class
