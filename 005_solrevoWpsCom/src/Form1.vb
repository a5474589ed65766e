''' <summary>
''' Chooser shown by WpsConnector.Init when several CAD instances run: each visible button
''' carries the drawing path of one instance, and buttonNr tells which one was clicked.
''' </summary>
Public Class Form1
    Public buttonNr As Integer = 0

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click, Button2.Click, Button3.Click
        If sender Is Button1 Then buttonNr = 1
        If sender Is Button2 Then buttonNr = 2
        If sender Is Button3 Then buttonNr = 3
        Me.Close()
    End Sub
End Class
