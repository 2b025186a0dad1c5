Imports System.IO

''' <summary>
''' Base of the program's tests: a fresh folder for each test, which is also AppPath, and the
''' program's forms closed and the folder removed afterwards.
''' </summary>
Public MustInherit Class Scratch
    Implements IDisposable

    Private Declare Function unlink Lib "libc" (ByVal Path As String) As Integer

    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "WrScr" & Guid.NewGuid().ToString("N").Substring(0, 8))

    Friend Shared ReadOnly Property Fm As WelroRa.My.MyProject.MyForms
        Get
            Return WelroRa.My.MyProject.Forms
        End Get
    End Property

    Protected Sub New()
        Directory.CreateDirectory(Dir)
        WelroRa.ModPublic.AppPath = Dir
        Ui.Messages.Clear() : Ui.Answer = DialogResult.OK
    End Sub

    ''' <summary>Writes Text to the file at Rel under Dir, making its folders; returns the full path.</summary>
    Protected Function Put(ByVal Rel As String, ByVal Text As String) As String
        Dim P = Path.Combine(Dir, Rel)
        Directory.CreateDirectory(Path.GetDirectoryName(P))
        File.WriteAllText(P, Text)
        Return P
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Sub()
                 Fm.FPre = Nothing : Fm.FFileMove = Nothing : Fm.FLogin = Nothing : Fm.FReg = Nothing : Fm.FAbout = Nothing : Fm.Form1 = Nothing
             End Sub)
        WelroRa.ModPublic.DupOk = False
        Try
            Directory.Delete(Dir, True)
            ' System.Drawing writes a path holding "\" as a file of that name beside the folder.
            ' Under MONO_IOMAP, File.Delete would read its backslash as a folder separator.
            For Each F In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(Dir) & "*")
                unlink(F)
            Next
        Catch
        End Try
    End Sub
End Class
