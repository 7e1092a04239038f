''' <summary>
''' Asks for the size of the JPEG in pixels: TextBox1 is the width, TextBox2 the height.
''' </summary>
Public Class Save
    Public Event SaveClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        RaiseEvent SaveClick(sender, e)
    End Sub
End Class
