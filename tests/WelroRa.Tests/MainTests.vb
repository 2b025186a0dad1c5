Imports WelroRa
Imports Xunit

Public Class MainTests
    Inherits ProgramTest

    ''' <summary>
    ''' TV holds "version|release date". The date part must match VerYear, VerMonth and VerDay.
    ''' </summary>
    <Fact>
    Public Sub MainWindow_Opens_WithVersionAndReleaseDate()
        OnUi(Sub()
                 Assert.True(Fm.Form1.Visible)
                 Dim Parts = Fm.Form1.TV.Text.Split("|"c)
                 Assert.Equal(2, Parts.Length)
                 Dim Released = CDate(Parts(1))
                 Assert.Equal({Released.Year, Released.Month, Released.Day}, {VerYear, VerMonth, VerDay})
             End Sub)
    End Sub

    <Fact>
    Public Sub About_OpensModallyFromMainWindow()
        Dim WasModal As Boolean
        ' LAbout is clicked through OnClick. FAbout.Modal is recorded while the form is shown and
        ' checked after Modal has closed it.
        OnUi(Sub() Modal(Fm.FAbout, Sub() Raise(Fm.Form1.LAbout, "OnClick"), Sub() WasModal = Fm.FAbout.Modal))
        Assert.True(WasModal)
    End Sub
End Class
