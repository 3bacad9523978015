' Keeps a list of accounts in a grid that is loaded from and saved to text files beside the
' executable. LoadAccounts reads Accounts.dat, whose first line is the master password and each
' later line one account, with every line passed through CDSSLIB.DECRYPT; it fills the grid and
' the category list and hides rows outside the chosen category. Clicking a cell copies its text to
' the clipboard and records the cell, which the double-click handler then uses to set a password
' or open the URL. SaveSettings runs only from OK and writes both files back; Grid.dat keeps the
' window bounds and column widths.
Imports System.ComponentModel
Imports System.IO
Public Class frmAccounts
    Inherits System.Windows.Forms.Form
    Public CDSSLIB As New ZALDEMEX_ClassLibrary.ZALDEMEX_Libary
    ''' <summary>
    ''' Read from the first line of Accounts.dat, written back first on save, and exposed through
    ''' MASTERPASSWORD.
    ''' </summary>
    Private sMasterPassword As String
    Private sAccountFile As String = Application.StartupPath & "\Accounts.dat"
    Private sGridFile As String = Application.StartupPath & "\Grid.dat"
    Private sLine As String = Nothing
    ''' <summary>
    ''' Set by each cell click, including -1 for header cells, and read by the double-click handler,
    ''' which uses these stored indices instead of its own event arguments.
    ''' </summary>
    Private nCurrentRow As Integer = 0
    Private nCurrentColumn As Integer = 0

    Public Declare Function GetOpenClipboardWindow Lib "user32" () As Integer

    ''' <summary>
    ''' Builds seven columns whose order fixes the field order of each account line: field 3 is the
    ''' password and field 6 the category.
    ''' </summary>
    Private Sub frmAccounts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TopMost = True


        Dim col1 As New DataGridViewTextBoxColumn
        col1.Name = "Account"
        col1.HeaderText = "Account"
        col1.Width = 100
        dgvAccounts.Columns.Add(col1)

        Dim col2 As New DataGridViewTextBoxColumn
        col2.Name = "URL"
        col2.HeaderText = "URL"
        col2.Width = 100
        dgvAccounts.Columns.Add(col2)

        Dim col3 As New DataGridViewTextBoxColumn
        col3.Name = "User Name"
        col3.HeaderText = "User Name"
        col3.Width = 80
        dgvAccounts.Columns.Add(col3)

        Dim col4 As New DataGridViewTextBoxColumn
        col4.Name = "Password"
        col4.HeaderText = "Password"
        col4.Width = 70
        dgvAccounts.Columns.Add(col4)

        Dim col5 As New DataGridViewTextBoxColumn
        col5.Name = "Extra"
        col5.HeaderText = "Extra"
        col5.Width = 70
        dgvAccounts.Columns.Add(col5)

        Dim col6 As New DataGridViewTextBoxColumn
        col6.Name = "Description"
        col6.HeaderText = "Description"
        col6.Width = 70
        dgvAccounts.Columns.Add(col6)

        Dim col7 As New DataGridViewTextBoxColumn
        col7.Name = "Category"
        col7.HeaderText = "Category"
        col7.Width = 70
        dgvAccounts.Columns.Add(col7)


        ' The first load fills the category list, which must exist before the saved index below
        ' can be applied.
        LoadAccounts()

        If hshAppSettings("Category_Index") IsNot Nothing Then
            ' A stale index falls back to the first category; for example, a saved 5 with 3
            ' categories gives 0, and with no category -1. A saved -1 passes through and shows all rows.
            If hshAppSettings("Category_Index") >= lstCategories.Items.Count Then
                lstCategories.SelectedIndex = Math.Min(0, lstCategories.Items.Count - 1)
            Else
                lstCategories.SelectedIndex = hshAppSettings("Category_Index")
            End If
            ' Reloads so that row visibility follows the restored category.
            LoadAccounts()
        End If

        If File.Exists(sGridFile) Then
            Dim objStreamReader As StreamReader
            objStreamReader = Nothing
            Try
                ' Grid.dat holds one value per line: left, top, width, height, then one width for
                ' each of the seven columns.
                objStreamReader = File.OpenText(sGridFile)
                Me.Left = objStreamReader.ReadLine
                Me.Top = objStreamReader.ReadLine
                Me.Width = objStreamReader.ReadLine
                Me.Height = objStreamReader.ReadLine

                For nIndex As Integer = 0 To dgvAccounts.Columns.Count - 1 Step 1

                    dgvAccounts.Columns(nIndex).Width = objStreamReader.ReadLine
                Next
            Catch ex As System.SystemException
                ' A line that won't convert to a number lands here, and End then stops the whole
                ' application, not just this form.
                MessageBox.Show(ex.ToString)
                End
            Finally
                objStreamReader.Close()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Clears the grid and refills it from Accounts.dat, so it is rerun whenever the category
    ''' filter changes. For example, a decoded line "Bank||me|X|||Home" splits into seven fields and
    ''' becomes one row. That row is shown only when no category is selected or "Home" is, and
    ''' "Home" is added to the list if absent. Categories are only ever added here, never removed.
    ''' </summary>
    Private Sub LoadAccounts()
        If System.IO.File.Exists(sAccountFile) Then
            Dim sFields(0) As String
            Dim objStreamReader As StreamReader
            Dim sDelimiter As String = "|"
            Dim nRowIndex = 0
            dgvAccounts.Rows.Clear()
            objStreamReader = Nothing
            Try
                objStreamReader = File.OpenText(sAccountFile)
                sMasterPassword = CDSSLIB.DECRYPT(objStreamReader.ReadLine)
                While objStreamReader.Peek <> -1
                    sLine = CDSSLIB.DECRYPT(objStreamReader.ReadLine)
                    ' An empty decoded line compares equal to Nothing and is skipped, so nRowIndex
                    ' counts only added rows and stays equal to each new row's index.
                    If sLine <> Nothing Then
                        sFields = sLine.Split(sDelimiter)
                        dgvAccounts.Rows.Add(sFields)

                        If lstCategories.SelectedIndex = -1 Then
                            dgvAccounts.Rows.Item(nRowIndex).Visible = True
                        ElseIf sFields(6) = lstCategories.Items(lstCategories.SelectedIndex) Then
                            dgvAccounts.Rows.Item(nRowIndex).Visible = True
                        Else

                            dgvAccounts.Rows.Item(nRowIndex).Visible = False
                        End If

                        If lstCategories.Items.Contains(sFields(6)) = False Then
                            lstCategories.Items.Add(sFields(6))
                        End If
                        nRowIndex = nRowIndex + 1
                    End If
                End While

            Catch ex As System.SystemException
                MessageBox.Show(ex.ToString)
                End
            Finally
                objStreamReader.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Lets other code read or replace the master password; a replaced value is what SaveSettings
    ''' writes as the first line.
    ''' </summary>
    Public Property MASTERPASSWORD() As String
        Get
            Return sMasterPassword
        End Get
        Set(ByVal Value As String)
            sMasterPassword = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.TopMost = False
        ' Only the OK path saves; Cancel closes the form and leaves both files as they were.
        SaveSettings()
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the clicked cell's text to the clipboard. The password column holds the encoded form,
    ''' so it is decoded first. If SetText throws, ForceClipboardToClose.exe is launched, any
    ''' failure to start it is ignored, and nothing is copied on that click.
    ''' </summary>
    Private Sub dgvAccounts_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAccounts.CellClick
        Dim bError As Boolean = False
        nCurrentColumn = e.ColumnIndex
        nCurrentRow = e.RowIndex

        ' Header clicks report -1 for the row or column and copy nothing.
        If nCurrentRow >= 0 And nCurrentColumn >= 0 Then
            Dim sColumn As String = dgvAccounts.Columns(nCurrentColumn).Name
            If dgvAccounts.Rows(nCurrentRow).Cells(sColumn).Value <> Nothing Then
                Dim sCopyClipboard As String = dgvAccounts.Rows(nCurrentRow).Cells(sColumn).Value.ToString
                If nCurrentColumn = 3 Then
                    sCopyClipboard = CDSSLIB.DECRYPT(sCopyClipboard)
                End If
                If sCopyClipboard <> Nothing And sCopyClipboard <> "" Then
                    Try
                        Clipboard.SetText(sCopyClipboard)
                    Catch ex As SystemException
                        bError = True

                    End Try
                End If
            End If
        End If
        If bError = True Then
            Try
                Process.Start("ForceClipboardToClose.exe")
            Catch ex As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Acts on the cell stored by the preceding single click. On the password column, a dialog asks
    ''' for a new password and the cell receives its encoded form; an empty answer leaves the cell
    ''' unchanged. On the URL column, the decoded password is copied, then the URL is started with
    ''' Process.Start and the form title becomes the account name.
    ''' </summary>
    Private Sub dgvAccounts_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAccounts.CellDoubleClick
        Dim bError As Boolean = False
        ' A header cell (row -1) holds no account.
        If nCurrentRow < 0 Then Exit Sub
        If nCurrentColumn = 3 Then
            Dim frmGETPASSWORD As New frmGetPasword
            frmGETPASSWORD.Text = "SET ACCOUNT PASSWORD"
            frmGETPASSWORD.ShowDialog()
            If frmGETPASSWORD.PASSWORD <> Nothing Then
                Dim sPassword As String = frmGETPASSWORD.PASSWORD
                dgvAccounts.Rows(nCurrentRow).Cells(3).Value = CDSSLIB.ENCRYPT(sPassword)
            End If
        ElseIf nCurrentColumn = 1 Then

            ' A cell never filled in, as on the new-entry row, holds Nothing and reads as "".
            Dim sDoubleClickValue As String = Convert.ToString(dgvAccounts.Rows(nCurrentRow).Cells(1).Value)
            Dim sPasswordValue As String = Convert.ToString(dgvAccounts.Rows(nCurrentRow).Cells("Password").Value)
            If sPasswordValue <> Nothing And sPasswordValue <> "" Then
                Try
                    Clipboard.SetText(CDSSLIB.DECRYPT(sPasswordValue))
                Catch ex As SystemException
                    bError = True
                End Try
            End If

            Dim bError2 As Boolean = False
            If bError = True Then
                Try
                    Process.Start("ForceClipboardToClose.exe")
                Catch ex As Exception
                    bError2 = True
                End Try
            End If

            ' The URL is not opened when both the copy and the helper launch failed.
            If bError2 = False Then
                Try
                    Process.Start(sDoubleClickValue)
                    Me.Text = Convert.ToString(dgvAccounts.Rows(nCurrentRow).Cells(0).Value)
                Catch ex As Exception
                    ' The URL is shown as the message text and the error message as the caption.
                    MessageBox.Show(sDoubleClickValue, ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    bError = True
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Rewrites Accounts.dat with the encoded master password followed by one encoded line per
    ''' account, then rewrites Grid.dat. Rows hidden by the category filter are still written.
    ''' Values read from the password cell are already encoded, so a password is encoded inside its
    ''' line as well.
    ''' </summary>
    Private Sub SaveSettings()

        ' Sorting first means the accounts are saved in order of account name.
        dgvAccounts.Sort(dgvAccounts.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        Dim objStreamWriter As StreamWriter
        objStreamWriter = File.CreateText(sAccountFile)
        objStreamWriter.WriteLine(CDSSLIB.ENCRYPT(sMasterPassword))
        Dim sAccount As String
        Dim sUrL As String
        Dim sUsername As String
        Dim sPassword As String
        Dim sExtra As String
        Dim sDescription As String
        Dim sCategory As String
        ' RowCount - 2 skips the grid's last row, which is the new-entry row when the grid allows
        ' adding rows; with three accounts RowCount is 4 and rows 0 to 2 are written.
        For i = 0 To dgvAccounts.RowCount - 2
            sAccount = dgvAccounts(0, i).Value
            sUrL = dgvAccounts(1, i).Value
            sUsername = dgvAccounts(2, i).Value
            sPassword = dgvAccounts(3, i).Value
            sExtra = dgvAccounts(4, i).Value
            sDescription = dgvAccounts(5, i).Value
            sCategory = dgvAccounts(6, i).Value

            ' An empty cell joins as an empty field, so each line keeps seven fields for
            ' LoadAccounts to split.
            sLine = sAccount & "|" & sUrL & "|" & sUsername & "|" & sPassword & "|" & sExtra & "|" & sDescription & "|" & sCategory
            objStreamWriter.WriteLine(CDSSLIB.ENCRYPT(sLine))
        Next
        objStreamWriter.Flush()
        objStreamWriter.Close()
        objStreamWriter.Dispose()
        objStreamWriter = Nothing

        Dim objStreamWriter2 As StreamWriter
        ' Write order must match the reading order in frmAccounts_Load.
        objStreamWriter2 = File.CreateText(sGridFile)
        objStreamWriter2.WriteLine(Me.Left)
        objStreamWriter2.WriteLine(Me.Top)
        objStreamWriter2.WriteLine(Me.Width)
        objStreamWriter2.WriteLine(Me.Height)

        For nIndex As Integer = 0 To dgvAccounts.Columns.Count - 1 Step 1

            objStreamWriter2.WriteLine(dgvAccounts.Columns(nIndex).Width)
        Next

        objStreamWriter2.Flush()
        objStreamWriter2.Close()
        objStreamWriter2.Dispose()
        objStreamWriter2 = Nothing

    End Sub


    ''' <summary>
    ''' Blocks typing in the password column, so the cell only changes through the double-click
    ''' dialog and always holds the encoded form.
    ''' </summary>
    Private Sub dgvAccounts_CellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvAccounts.CellBeginEdit
        If e.ColumnIndex = 3 Then
            e.Cancel = True
        End If

    End Sub

    Private Sub lstCategories_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lstCategories.Click

        ' Stored so that frmAccounts_Load can restore the same filter the next time the form
        ' opens.
        hshAppSettings("Category_Index") = lstCategories.SelectedIndex

        LoadAccounts()
    End Sub


    ''' <summary>
    ''' Clears the selection; -1 makes LoadAccounts show every row and is stored like any other
    ''' index.
    ''' </summary>
    Private Sub btnShowAllCategories_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowAllCategories.Click
        lstCategories.SelectedIndex = -1
        hshAppSettings("Category_Index") = lstCategories.SelectedIndex
        LoadAccounts()

    End Sub
End Class
