Option Explicit On
Option Strict Off

Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.Win32
Imports System.Management
Imports System.Text.RegularExpressions

Module modGeneral
    ''' <summary>
    ''' Set once, when the module is first used, to the folder holding the executable.
    ''' </summary>
    Public sAppPath As String = Application.StartupPath
#Region "GENERAL VARIABLES"
    Public lSSIndex As Integer

    Public DisplayImage As frmDisplayImage
    Public BlankScreen As New frmBlankScreen

    Public sProgramName As String
    Public sVersion As String
    Public sProductURL As String
    Public sConfigFile As String
    Public sWallPapers As String
    Public sCategories As String
    Public sRegFile As String
    Public sInitialRegLine As String

    Public sMachineID As String
    Public sEvaluationID As String
    Public sRegistrationID As String

    Public sSelectedImage As String
    Public sFirstRun As String = Nothing

    Public REGCODE As String
    Public bRegister As Boolean
    Public bCancelflag As Boolean
    Public bSSCancel As Boolean
    Public dtFirstRunDate As Date

    Public hshAppSettings As New Hashtable
    Public nDaysRemain As Integer

    Public nThumbWidth As Integer
    Public nThumbHeight As Integer

    Public nBMWidth As Integer
    Public nBMHeight As Integer

#End Region

    Private KEY_64() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
    Private IV_64() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}

    Private KEY_192() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
    Private IV_192() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}

    ''' <summary>
    ''' Encrypts with DES using KEY_64 and IV_64 and returns Base64 text that Decrypt can reverse.
    ''' Returns Nothing for empty input, and also after any failure, which is shown in a message
    ''' box.
    ''' </summary>
    Public Function Encrypt(ByVal value As String) As String
        Dim objDesProvider As DESCryptoServiceProvider
        Dim objMemoryStream As MemoryStream
        Dim objCryptoStream As CryptoStream
        Dim objCryptoWriter As StreamWriter
        Dim retValue As String = Nothing

        ' In Visual Basic, Nothing compares equal to "", so a Nothing argument also skips
        ' encryption.
        If value <> "" Then
            objDesProvider = New DESCryptoServiceProvider()
            objMemoryStream = New MemoryStream
            Try
                objCryptoStream = New CryptoStream(objMemoryStream, objDesProvider.CreateEncryptor(KEY_64, IV_64), CryptoStreamMode.Write)
                objCryptoWriter = New StreamWriter(objCryptoStream)
                objCryptoWriter.Write(value)
                ' The writer must be flushed first so its buffered characters reach the crypto
                ' stream; FlushFinalBlock then pads and writes the last block, and no further
                ' writes are possible after it.
                objCryptoWriter.Flush()
                objCryptoStream.FlushFinalBlock()
                objMemoryStream.Flush()
                ' GetBuffer can be longer than the data written, so only Length bytes are encoded;
                ' for example, "hello" becomes 5 UTF-8 bytes, is padded to 8 bytes, and yields 12
                ' Base64 characters.
                retValue = Convert.ToBase64String(objMemoryStream.GetBuffer, 0, CInt(objMemoryStream.Length))
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
        Return retValue
    End Function


    ''' <summary>
    ''' Builds an identifier from WMI Win32_Processor rows by joining six fields with "|". With
    ''' several processors, their strings run together with no separator between them, and Nothing
    ''' is returned if there are no rows. This local variable hides the module-level sMachineID.
    ''' </summary>
    Public Function sGetMachineID() As String
        Dim oName As ManagementObject
        Dim oCollection As ManagementObjectCollection
        Dim oSearch As ManagementObjectSearcher
        Dim sMachineID As String = Nothing

        oSearch = New ManagementObjectSearcher("Select * from Win32_Processor")
        oCollection = oSearch.Get

        For Each oName In oCollection
            sMachineID += oName("SystemName")
            sMachineID += "|" + oName("Name").ToString.Trim
            sMachineID += "|" & oName("DeviceID")
            sMachineID += "|" & oName("ProcessorID")
            sMachineID += "|" & oName("Manufacturer")
            sMachineID += "|" & oName("Caption")
        Next
        Return sMachineID
    End Function

    ''' <summary>
    ''' Reverses Encrypt: it decodes the Base64 text, decrypts with the same key and IV, and reads
    ''' the bytes back as text. Returns Nothing for empty input or on failure.
    ''' </summary>
    Public Function Decrypt(ByVal value As String) As String
        Dim objDesProvider As DESCryptoServiceProvider
        Dim objCryptoStream As CryptoStream
        Dim objCryptoReader As StreamReader
        Dim retValue As String = Nothing

        If value <> "" Then
            objDesProvider = New DESCryptoServiceProvider
            Try
                Dim buffer As Byte() = Convert.FromBase64String(value)
                Dim objMemoryStream As New MemoryStream(buffer)
                objCryptoStream = New CryptoStream(objMemoryStream, objDesProvider.CreateDecryptor(KEY_64, IV_64), CryptoStreamMode.Read)
                objCryptoReader = New StreamReader(objCryptoStream)
                retValue = objCryptoReader.ReadToEnd
            Catch ex As Exception
                ' Only these two exact message texts are ignored and return Nothing; any other
                ' failure, such as bad padding, is shown in a dialog.
                If ex.Message = "Invalid length for a Base-64 string." Or _
                   ex.Message = "Invalid length for a Base-64 char array." Then
                    'No text
                Else
                    MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK)
                End If
            End Try
        End If
        Return retValue
    End Function

    ''' <summary>
    ''' sDelimiter is treated as a regular-expression pattern, not literal text, so characters such
    ''' as "|" or "." must be escaped. Empty fields are kept, so "a,b,,c" split on "," gives four
    ''' parts, one of them empty.
    ''' </summary>
    Public Function ParseLine(ByVal oneLine As String, ByVal sDelimiter As String) As String()
        Dim oRegEx As New Regex(sDelimiter)
        Dim arrParts() As String
        arrParts = oRegEx.Split(oneLine)
        Return arrParts
    End Function
End Module
