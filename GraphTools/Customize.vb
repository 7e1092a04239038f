''' <summary>
''' Forwards a Button1 click as SaveClick, and GraphForm then sets the graph title from TextBox2.
''' </summary>
Public Class Customize
    Public Event SaveClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The sender passed on is Button1 itself, not this form.
        RaiseEvent SaveClick(sender, e)
    End Sub
End Class
