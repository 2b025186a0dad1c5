Imports System.IO

''' <summary>
''' Base of the file, preview and image tests: a fresh folder for each test, which is also AppPath,
''' and the program's forms closed afterwards.
''' </summary>
Public MustInherit Class Scratch
    Implements IDisposable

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
                 Fm.FPre = Nothing : Fm.FFileMove = Nothing : Fm.Form1 = Nothing
             End Sub)
        WelroRa.ModPublic.DupOk = False
        Try
            Directory.Delete(Dir, True)
            ' System.Drawing writes a path holding "\" as a file of that name beside the folder.
            For Each F In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(Dir) & "*")
                File.Delete(F)
            Next
        Catch
        End Try
    End Sub
End Class
