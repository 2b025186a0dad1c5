''' <summary>
''' Handles its own Load event with an empty handler, adding nothing at load.
''' </summary>
Public Class FAbout

    Private Sub FAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub
End Class
