Imports System.IO
Imports System.Reflection
Imports WelroRa

''' <summary>
''' Base of the main program's window tests: each test gets a program folder of its own (AppPath,
''' holding a copy of ProgramInfos.dll), no saved settings, the shared state as at start and the
''' main window shown. Forms are closed and the folder removed afterwards.
''' </summary>
Public MustInherit Class ProgramTest
    Inherits Scratch

    Protected Sub New()
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "ProgramInfos.dll"), Path.Combine(Dir, "ProgramInfos.dll"))
        ' Value by value: after deleting the whole section Mono's registry may drop the next writes.
        Dim Saved = GetAllSettings("DCDocBatDo", "Default")
        For I = 0 To If(Saved Is Nothing, -1, Saved.GetUpperBound(0))
            DeleteSetting("DCDocBatDo", "Default", Saved(I, 0))
        Next
        ChrgPath = Dir : AppPur = Path.Combine(Dir, "ProgramInfos.docx")
        HasRegStr = "" : MDTPpr = "" : NetRegMode = False : HasRegHere = False : HasBeenCrk = False
        Haslogin = False : HasLoginOk = False : CloseAll = False : VLD = False : VIPVld = False
        PubVer = False : ChangeReg = False : LowVersion = False : UseLowMode = False : DspRegFlag = True
        RegType = 0 : RegDTType = 0 : CustRegType = 0 : CustomRegSum = 0 : UType = 0 : TotalPrice = 0
        MonPrice = 288 : HalfYearPrice = 688 : FullYearPrice = 998 : LongPrice = 6000
        OnUi(Sub() Fm.Form1.Show())
    End Sub

    ''' <summary>
    ''' Sets the release date in Form1.TV to the program file's date moved by Days, as the login
    ''' compares them (the test runner is the program file here).
    ''' </summary>
    Protected Shared Sub SetRelease(ByVal Days As Integer)
        Fm.Form1.TV.Text = "1.0.0|" & FileDateTime(Application.ExecutablePath).AddDays(Days).ToString("yyyy-MM-dd")
    End Sub

    ''' <summary>Raises a control's mouse event the way a click of the user does (OnClick, OnDoubleClick).</summary>
    Protected Shared Sub Raise(ByVal C As Control, ByVal OnEvent As String)
        GetType(Control).GetMethod(OnEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Runs Open, which shows F modally, runs Work once F is shown and then closes F unless it is
    ''' gone already; a failure of Work is passed on after Open returns.
    ''' </summary>
    Protected Shared Sub Modal(ByVal F As Form, ByVal Open As Action, ByVal Work As Action)
        Dim Failure As Exception = Nothing, Shown As Boolean
        ' Mono raises Shown again each time the form is made visible again.
        Dim H As EventHandler = Sub(s, e)
                                    If Shown Then Return
                                    Shown = True
                                    Try
                                        ' Lets the form settle first: message boxes raised at once in Shown can be lost.
                                        Pump(100)
                                        Work()
                                    Catch ex As Exception
                                        Failure = ex
                                    Finally
                                        If Not F.IsDisposed Then F.Close()
                                    End Try
                                End Sub
        AddHandler F.Shown, H
        Try
            Open()
        Finally
            RemoveHandler F.Shown, H
        End Try
        If Failure IsNot Nothing Then Throw New Exception("while " & F.Name & " was shown", Failure)
        If Not Shown Then Throw New Exception(F.Name & " was not shown")
    End Sub

    ''' <summary>Opens FLogin as the main window's login button does and runs Work in it.</summary>
    Friend Shared Sub InLogin(ByVal Work As Action(Of FLogin))
        Dim F = Fm.FLogin
        Modal(F, Sub() Fm.Form1.BLogin.PerformClick(), Sub() Work(F))
    End Sub

    ''' <summary>Opens FReg as a double-click on the main window's LReg does and runs Work in it.</summary>
    Friend Shared Sub InReg(ByVal Work As Action(Of FReg))
        Dim F = Fm.FReg
        Modal(F, Sub() Raise(Fm.Form1.LReg, "OnDoubleClick"), Sub() Work(F))
    End Sub
End Class
