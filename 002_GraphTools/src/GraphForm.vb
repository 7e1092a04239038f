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
    Private Sub GraphWindowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TitleWindow.SaveClick
        GraphWindow.Graph.GraphPane.Title.Text = TitleWindow.TextBox2.Text
        GraphWindow.Graph.Refresh()
        TitleWindow.Hide()
    End Sub
    Private Sub SaveWindowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveWindow.SaveClick
        Dim saveimage As New System.Windows.Forms.SaveFileDialog
        saveimage.AddExtension = True
        saveimage.Filter = "Jpeg | *.jpg"
        saveimage.ShowDialog()
        ' A new dialog is made on each click, so an empty name means the user cancelled.
        If saveimage.FileName <> "" Then
            ' CInt throws if either box holds no number; scale 1.0 keeps the size as typed.
            GraphWindow.Graph.GraphPane.GetImage(CInt(SaveWindow.TextBox1.Text), CInt(SaveWindow.TextBox2.Text), 1.0F).Save(saveimage.FileName, Imaging.ImageFormat.Jpeg)
        End If
        ' Hide rather than close so the same window can be shown again.
        SaveWindow.Hide()
    End Sub

    Private Sub ShowSave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphWindow.ShowSaveDialog
        SaveWindow.Show()
    End Sub
    Private Sub ShowCustomize(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphWindow.ShowCustomizeDialog
        TitleWindow.Show()
    End Sub
End Class
