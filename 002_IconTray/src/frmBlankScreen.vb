''' <summary>
''' A form with no behavior of its own; its load handler does nothing.
''' </summary>
Public Class frmBlankScreen

    Private Sub frmBlankScreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
