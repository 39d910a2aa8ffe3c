Imports Microsoft.Win32
Imports LorriTro.IniConfigration

Public Class OptionsTests

    Private Const Received As String = "Account information received successfully"

    ''' <summary>
    ''' encryptPWD reads its input from the shared strPass field, so this helper overwrites that
    ''' field. The result is cut before its first Chr(0), to compare with the stored value.
    ''' </summary>
    Private Shared Function Encrypted(ByVal password As String) As String
        ELDALIOModule.strPass = password
        Dim result As String = ELDALIOModule.encryptPWD()
        Return Left(result, InStr(result, Chr(0)) - 1)
    End Function

    ''' <summary>
    ''' Queues only the options-window step that fills both boxes and clicks Login. The caller
    ''' queues the message box that the login shows and any later steps.
    ''' </summary>
    Private Shared Sub LogIn(ByVal dialogs As Dialogs, ByVal userName As String, ByVal password As String)
        dialogs.Answer(Of frmOptions)(Sub(f)
                                          f.txtUsername.Text = userName
                                          f.txtPassword.Text = password
                                          f.btnLogin.PerformClick()
                                      End Sub)
    End Sub

    ''' <summary>
    ''' One Run covers the whole exchange: login succeeds and shows a message box, then the options
    ''' window, topmost again, is answered a second time to tick toll-free and apply.
    ''' </summary>
    <Fact>
    Public Sub LoginThenOkSavesTheAccountAndEnablesTheToolbar()
        Dim started As New StartedAddIn()
        Dim dialogs As New Dialogs()
        LogIn(dialogs, "alice@example.com", "alice-pass1")
        dialogs.AnswerMessage(DialogResult.OK)
        dialogs.Answer(Of frmOptions)(Sub(f)
                                          f.chkTollFree.Checked = True
                                          f.btnApply.PerformClick()
                                      End Sub)

        dialogs.Run(Sub() started.Button("Options").Execute())

        Assert.Equal({Received}, dialogs.Messages)
        Dim saved As New IniFile(started.SettingsFile, True)
        Assert.Equal("alice@example.com", saved.GetKey("UserName", "User Info").Value)
        Assert.Equal(Encrypted("alice-pass1"), saved.GetKey("Password", "User Info").Value)
        Assert.NotEqual("alice-pass1", saved.GetKey("Password", "User Info").Value)
        Assert.Equal("True", saved.GetKey("UseTollFree", "Meeting Info").Value)
        ' None of these values were typed in. They arrive with the account information received at
        ' login and are saved alongside the account.
        Assert.Equal("4711021", saved.GetKey("Passcode", "Meeting Info").Value)
        Assert.Equal("8833", saved.GetKey("HostID", "Meeting Info").Value)
        Assert.Equal("990044", saved.GetKey("SkypePrefix", "Meeting Info").Value)
        Assert.Equal("UK 44 20 7946 0000, US 1 (555) 010-0199, DE 49 30 1234 5678", saved.GetKey("Includenumbers", "Data").Value)
        Assert.Equal("US 1 (800) 555-0100, UK 0800 555 0101", saved.GetKey("Excludenumbers", "Data").Value)
        ' The account is saved both to the settings file and to the registry key, with the same
        ' encrypted password in each.
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey(ELDALIOModule.regKey)
        Assert.Equal("alice@example.com", key.GetValue("UserName"))
        Assert.Equal(Encrypted("alice-pass1"), key.GetValue("Password"))
        Assert.True(started.Button("Schedule RenveRia Conference").Enabled)
        Assert.True(started.Button("Manage Account").Enabled)
    End Sub

    <Fact>
    Public Sub LoginAsksForTheUserNameAndShowsTheServiceError()
        Dim started As New StartedAddIn()
        Dim dialogs As New Dialogs()
        Dim applyEnabled As Boolean = True
        LogIn(dialogs, "", "alice-pass1")
        dialogs.AnswerMessage(DialogResult.OK)
        LogIn(dialogs, "alice@example.com", "wrong")
        ' Answering the error with No leaves the options window open, so the last step can read
        ' whether Apply is enabled and then cancel.
        dialogs.AnswerMessage(DialogResult.No)
        dialogs.Answer(Of frmOptions)(Sub(f)
                                          applyEnabled = f.btnApply.Enabled
                                          f.btnCancel.PerformClick()
                                      End Sub)

        dialogs.Run(Sub() started.Button("Options").Execute())

        Assert.Equal({"Please enter User Name", "Please try again.  We could not read your account information. Error detail : Invalid user name or password."}, dialogs.Messages)
        ' Apply stays disabled after a failed login, and the checks below show that neither the
        ' settings file nor the registry got a user name.
        Assert.False(applyEnabled)
        Assert.Single(started.Log().Split({vbLf}, StringSplitOptions.None).Where(Function(l) l.Contains("Trying to get data from ELDALIO")))
        Assert.Equal("", New IniFile(started.SettingsFile, True).GetKey("UserName", "User Info").Value)
        Assert.Null(Registry.CurrentUser.OpenSubKey(ELDALIOModule.regKey).GetValue("UserName"))
        Assert.False(started.Button("Schedule RenveRia Conference").Enabled)
    End Sub

    <Fact>
    Public Sub ReopenedOptionsShowTheSavedAccountAndLogInAgain()
        Dim started As New StartedAddIn()
        Dim dialogs As New Dialogs()
        Dim shown As String() = Nothing
        Dim kept As String = Nothing
        LogIn(dialogs, "bob", "bob-pass2")
        dialogs.AnswerMessage(DialogResult.OK)
        dialogs.Answer(Of frmOptions)(Sub(f) f.btnApply.PerformClick())
        dialogs.Run(Sub() started.Button("Options").Execute())

        dialogs.Answer(Of frmOptions)(Sub(f)
                                          shown = {f.txtUsername.Text, f.txtPassword.Text, f.chkTollFree.Checked.ToString()}
                                          ' _info is read through reflection, to see the password
                                          ' as the form keeps it for saving rather than as its
                                          ' text box shows it.
                                          kept = CType(GetType(frmOptions).GetField("_info", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), frmOptions.UserConfig).Password
                                          f.btnLogin.PerformClick()
                                      End Sub)
        dialogs.AnswerMessage(DialogResult.OK)
        dialogs.Answer(Of frmOptions)(Sub(f) f.btnCancel.PerformClick())
        dialogs.Run(Sub() started.Button("Options").Execute())

        Assert.Equal({"bob", "bob-pass2", "False"}, shown)
        ' The settings the dialog saves keep the password encrypted while it shows it decrypted.
        Assert.Equal(Encrypted("bob-pass2"), kept)
        Assert.Equal({Received, Received}, dialogs.Messages)
        Dim saved As New IniFile(started.SettingsFile, True)
        ' The account data differs by user: this login brings another include list and HostID than
        ' the first test's login saved.
        Assert.Equal("US 1 (555) 010-0142 x12", saved.GetKey("Includenumbers", "Data").Value)
        Assert.Equal("1209", saved.GetKey("HostID", "Meeting Info").Value)
    End Sub

End Class
