''' <summary>
''' Full-screen image of a wallpaper, for the preview and the slide show. A click or Esc closes it
''' and ends the slide show (bSSCancel).
''' </summary>
Public Class frmDisplayImage
    Inherits System.Windows.Forms.Form

    Friend WithEvents pctImage As New PictureBox
    Friend WithEvents lblFileName As New Label

    Public Sub New()
        pctImage.Dock = DockStyle.Fill
        lblFileName.Dock = DockStyle.Bottom
        lblFileName.ForeColor = Color.White
        Controls.Add(pctImage)
        Controls.Add(lblFileName)
        BackColor = Color.Black
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.Manual
        KeyPreview = True
    End Sub

    Private Sub frmDisplayImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pctImage.Click, lblFileName.Click, MyBase.Click
        bSSCancel = True
        Close()
    End Sub

    Private Sub frmDisplayImage_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then frmDisplayImage_Click(sender, e)
    End Sub
End Class
