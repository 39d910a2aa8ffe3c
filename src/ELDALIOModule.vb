' Shared settings and helpers: picks and stores a working folder under the current user's
' application-data directory, wraps a native library's password encrypt and decrypt calls, reads
' values under regKey in the current-user registry hive, and passes trace messages to the
' TraceWriterEx singleton. The AppPath setter saves the folder as the registry value "Path", which
' ReturnAppPath reads back, and TraceWriterEx places its log files in AppPath. The encryption
' wrappers take their input from strPass and return the library's output through strDecrypt, so
' strPass must be set before either is called.
Imports System.Runtime.InteropServices

Module ELDALIOModule
    Public IniFileName As String = "ELDALIOConfig.ini"
    Public regKey As String = "Software\ELDALIO\EVNODOR plugin"

#Region "func and event handles for sdEncrypt dll."
    ''' <summary>
    ''' strPass is the input to both encryptPWD and decryptPWD, and strDecrypt receives the native
    ''' result in both.
    ''' </summary>
    Public strPass As String
    Public strEncrypt As String
    Public strDecrypt As String

    '//"Encrypt" returns True when you succeeded in encrypting.
    '//Then an encrypted password is stored in "encryptPWD".
    '//"encryptPWD" should be used to store a password.
    Declare Function Encrypt Lib "DSLVVb.dll" ( _
        ByVal password As String, _
        ByVal encryptPWD As String _
   ) As Boolean

    '//"Decrypt" returns True when you succeeded in decrypting.
    '//Then a decrypted password is stored in "decryptPWD".
    '//"decryptPWD" should be used to a password for your application.
    Declare Function Decrypt Lib "DSLVVb.dll" ( _
        ByVal encryptPWD As String, _
        ByVal decryptPWD As String _
    ) As Boolean


#End Region

    ''' <summary>
    ''' Stays empty until it is set or first read; the getter then fills it with the default
    ''' "ELDALIO" folder under application data.
    ''' </summary>
    Private _appPath As String = ""
    Public Property AppPath() As String
        Get
            ' A blank stored path, or one that no longer exists on disk, falls through to the
            ' default folder, which is created if missing and then cached. For example, if
            ' "D:\Logs" was set and later deleted, the next read returns the default folder.
            If _appPath.Trim.Length <> 0 Then
                If IO.Directory.Exists(_appPath) Then
                    Return _appPath
                Else
                    If Not IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO") Then
                        IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO")
                    End If
                    _appPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO"
                    Return _appPath
                End If

            Else
                If Not IO.Directory.Exists(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO") Then
                    IO.Directory.CreateDirectory(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO")
                End If
                _appPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO"
                Return _appPath
            End If


        End Get
        Set(ByVal value As String)
            ' A blank value resets the path to the default folder. Any other value is trimmed and
            ' kept without checking that it exists, because the getter checks on each read.
            If value.Trim.Length = 0 Then
                _appPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData & "\ELDALIO"
            Else
                _appPath = value.Trim
            End If
            ' CreateSubKey opens the key under the current user, or creates it, so the chosen
            ' folder persists as "Path" for ReturnAppPath.
            My.Computer.Registry.CurrentUser.CreateSubKey(regKey).SetValue("Path", _appPath.Trim)

        End Set
    End Property

    ' Declaration for the Windows API's
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ' Declaration of Global Constants
    Public Const SW_SHOWMAXIMIZED As Integer = 3

#Region "Write Traces"

    ''' <summary>
    ''' Write Error In Error Log
    ''' </summary>
    ''' <param name="message">Custom Error Msg.</param>
    ''' <remarks></remarks>
    Public Sub AddTrace(ByVal message As String)
        ' Each overload hands off to the singleton. The first call constructs that writer, which
        ' reads AppPath and so may create the default folder.
        TraceWriterEx.GetInstance.WriteLine(message)
    End Sub
    ''' <summary>
    ''' Write Error In Error Log
    ''' </summary>
    ''' <param name="ex">Exception</param>
    ''' <remarks></remarks>
    Public Sub AddTrace(ByVal ex As Exception)
        TraceWriterEx.GetInstance.WriteLine(ex)
    End Sub
    ''' <summary>
    ''' Write Error In Error Log
    ''' </summary>
    ''' <param name="ex">Exception</param>
    ''' <param name="customErrMsg">Custom Error Msg.</param>
    ''' <remarks></remarks>
    Public Sub AddTrace(ByVal ex As Exception, ByVal customErrMsg As String)
        TraceWriterEx.GetInstance.WriteLine(ex, customErrMsg)
    End Sub

#End Region

#Region " Encryption"

    Public Function encryptPWD() As String

        ' The caller sets strPass first. An empty return means the library call returned False.
        If Encrypt(strPass, strDecrypt) = True Then
            Return strDecrypt
        Else
            Return ""
        End If

    End Function

    Public Function decryptPWD() As String

        ' Here strPass holds the encrypted text and the decrypted result comes back through
        ' strDecrypt. An empty return means the call failed.
        If Decrypt(strPass, strDecrypt) = True Then
            Return strDecrypt
        Else
            Return ""
        End If

    End Function

    Public Function IsELDALIORegExist() As Boolean
        ' Returns True only when the key exists and both the UserName and Password values are
        ' present and non-blank after trimming. The key is reopened for every check.
        If My.Computer.Registry.CurrentUser.OpenSubKey(regKey, True) IsNot Nothing Then
            If My.Computer.Registry.CurrentUser.OpenSubKey(regKey, True).Name IsNot Nothing Then
                If (My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("UserName") IsNot Nothing) And (My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("Password") IsNot Nothing) Then
                    If (My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("UserName").ToString.Trim.Length <> 0) And (My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("Password").ToString.Trim.Length <> 0) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If

            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    Public Function ReturnAppPath() As String
        ' Returns the stored "Path" value, or an empty string when the key or the value is
        ' missing. It does not check that the folder still exists.
        If My.Computer.Registry.CurrentUser.OpenSubKey(regKey, True) IsNot Nothing Then
            If My.Computer.Registry.CurrentUser.OpenSubKey(regKey, True).Name IsNot Nothing Then
                If (My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("Path") IsNot Nothing) Then
                    Return My.Computer.Registry.CurrentUser.OpenSubKey(regKey).GetValue("Path")
                Else
                    Return ""
                End If

            Else
                Return ""
            End If

        Else
            Return ""
        End If
    End Function


#End Region

End Module
