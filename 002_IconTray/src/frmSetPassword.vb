''' <summary>
''' Collects a new password twice and hands the confirmed text back through NEWPASSWORD. OK closes
''' the form only when both boxes match; otherwise it warns and stays open. Cancel sets the stored
''' value to Nothing before closing, so a caller reading NEWPASSWORD after the dialog closes can
''' tell a cancel from a confirmed entry.
''' </summary>
Public Class frmSetPassword
    Private sNewPWD As String
    Private sConfirmNewPWD As String

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        sConfirmNewPWD = Nothing
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtConfirmedNewPassword.Text = txtNewPassword.Text Then
            sConfirmNewPWD = txtConfirmedNewPassword.Text
            Me.Close()
        Else
            MessageBox.Show("Passwords not matched!", "WARNING!")
        End If
    End Sub

    Public Property NEWPASSWORD() As String
        Get
            Return sConfirmNewPWD
        End Get
        Set(ByVal Value As String)
            sConfirmNewPWD = Value
        End Set
    End Property

    Private Sub frmSetPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtNewPassword.Focus()
    End Sub
End Class
