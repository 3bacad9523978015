''' <summary>
''' Asks for a password. PASSWORD set before ShowDialog is the prompt; read after it, it is the
''' password typed, or Nothing after Cancel.
''' </summary>
Public Class frmGetPasword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The form builds its own controls in code, so the fixed bounds here set the whole layout;
    ''' Enter presses OK and Esc presses Cancel through AcceptButton and CancelButton.
    ''' </summary>
    Private lblPrompt As New Label
    Private txtPassword As New TextBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button
    ''' <summary>
    ''' sPassword holds two values in turn: before Load it is the prompt set through PASSWORD, and
    ''' after Load it is the typed text once OK stores it.
    ''' </summary>
    Private sPassword As String

    Public Sub New()
        lblPrompt.SetBounds(10, 10, 270, 20)
        txtPassword.SetBounds(10, 35, 270, 20)
        txtPassword.PasswordChar = "*"c
        btnOK.SetBounds(120, 65, 75, 25)
        btnOK.Text = "OK"
        btnCancel.SetBounds(205, 65, 75, 25)
        btnCancel.Text = "Cancel"
        Controls.AddRange(New Control() {lblPrompt, txtPassword, btnOK, btnCancel})
        ClientSize = New Size(290, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Public Property PASSWORD() As String
        Get
            Return sPassword
        End Get
        Set(ByVal Value As String)
            sPassword = Value
        End Set
    End Property

    Private Sub frmGetPasword_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' When no prompt was set before ShowDialog, the label shows the window caption instead.
        lblPrompt.Text = If(sPassword, Text)
        ' Clearing the field here makes a Cancel, or a window closed any other way, read back as
        ' Nothing.
        sPassword = Nothing
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        sPassword = txtPassword.Text
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub
End Class
