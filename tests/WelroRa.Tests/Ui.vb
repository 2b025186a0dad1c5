Imports System.Threading

''' <summary>
''' Runs the program's forms for the tests. The program keeps one default instance of each form
''' per thread (My.Forms), so every test works on one thread of its own, as the program does on its
''' main thread. Message boxes are answered, and their texts kept, while a test waits in them.
''' </summary>
Module Ui
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = StartUi()
    ''' <summary>Texts of the message boxes shown so far, newest last.</summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The answer given to the next message boxes.</summary>
    Public Answer As DialogResult = DialogResult.OK
    ''' <summary>Forms to close as soon as they show modally, by name or by type name (Mono's file dialogs are a "DialogForm").</summary>
    Public ReadOnly CloseWhenShown As New List(Of String)

    Private Function StartUi() As Thread
        Dim T As New Thread(Sub()
                                Dim Answerer As New Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
                                AddHandler Answerer.Tick, AddressOf AnswerDialogs
                                For Each A In Work.GetConsumingEnumerable()
                                    A()
                                Next
                            End Sub)
        T.SetApartmentState(ApartmentState.STA)
        T.IsBackground = True
        T.Start()
        Return T
    End Function

    Private Sub AnswerDialogs(ByVal sender As Object, ByVal e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If F.GetType().Name = "MessageBoxForm" Then
                Messages.Add(F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F))
                F.DialogResult = Answer
            ElseIf F.Modal AndAlso (CloseWhenShown.Contains(F.Name) OrElse CloseWhenShown.Contains(F.GetType().Name)) Then
                F.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs A on the forms' thread and returns when it has finished, passing on its failure.
    ''' </summary>
    Public Sub OnUi(ByVal A As Action)
        Dim Failure As Exception = Nothing
        Using Done As New ManualResetEventSlim
            Work.Add(Sub()
                         Try
                             A()
                         Catch ex As Exception
                             Failure = ex
                         Finally
                             Done.Set()
                         End Try
                     End Sub)
            Done.Wait()
        End Using
        If Failure IsNot Nothing Then Throw New Exception("on the forms' thread", Failure)
    End Sub

    ''' <summary>
    ''' Lets the forms work for a while.
    ''' </summary>
    Public Sub Pump(ByVal Ms As Integer)
        Dim Until = Now.AddMilliseconds(Ms)
        Do While Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub
End Module
