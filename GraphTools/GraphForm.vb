Imports SensorInterfaceLibrary
Imports ZedGraph
Imports System.Drawing.Drawing2D


Public Class GraphForm
    Private WithEvents GraphWindow As New ViewLog
    Private WithEvents TitleWindow As New Customize
    Private WithEvents SaveWindow As New Save

    Public Sub New(ByVal oLog As Log)
        GraphWindow.Show(oLog)
    End Sub
    Private Sub TitleWindowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TitleWindow.SaveClick
        GraphWindow.Graph.GraphPane.Title.Text = TitleWindow.TextBox2.Text
        GraphWindow.Graph.Refresh()
        TitleWindow.Hide()
    End Sub
    Private Sub SaveWindowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveWindow.SaveClick
        Dim width, height As Integer
        Integer.TryParse(SaveWindow.TextBox1.Text, width)
        Integer.TryParse(SaveWindow.TextBox2.Text, height)
        ' A box without a whole number gives 0, and a size below 1 leaves the window open to mend it.
        If width < 1 Or height < 1 Then Exit Sub
        Dim saveimage As New System.Windows.Forms.SaveFileDialog
        saveimage.AddExtension = True
        saveimage.Filter = "Jpeg | *.jpg"
        saveimage.ShowDialog()
        ' A new dialog is made on each click, so an empty name means the user cancelled.
        If saveimage.FileName <> "" Then
            ' Scale 1.0 keeps the size as typed.
            Using image As Bitmap = GraphWindow.Graph.GraphPane.GetImage(width, height, 1.0F)
                image.Save(saveimage.FileName, Imaging.ImageFormat.Jpeg)
            End Using
        End If
        ' Hide rather than close so the same window can be shown again.
        SaveWindow.Hide()
    End Sub

    Private Sub ShowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphWindow.ShowSaveDialog
        ' A window closed with its close button is disposed, so a new one takes its place.
        If SaveWindow.IsDisposed Then SaveWindow = New Save
        SaveWindow.Show()
    End Sub
    Private Sub ShowCustomize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphWindow.ShowCustomizeDialog
        If TitleWindow.IsDisposed Then TitleWindow = New Customize
        TitleWindow.Show()
    End Sub
End Class
