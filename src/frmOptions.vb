Imports System.IO
Imports System.Net
Imports LorriTro.IniConfigration

''' <summary>
''' Holds the INI-backed settings for the form's whole life. The form constructor creates it, and
''' FormClosed disposes it.
''' </summary>
Public Class frmOptions
    Private _info As UserConfig
    ''' <summary>
    ''' Holds the service's last XML reply. It stays Nothing until LoadXML runs, and ApplySettings
    ''' copies meeting values from it only when it has at least one table.
    ''' </summary>
    Private _dataSet As DataSet = Nothing
    Private _isFileUpdated As Boolean = False
    ''' <summary>
    ''' Set only after frmOptions_Load has filled the controls. Loading sets the text boxes and the
    ''' check box, which fires their change handlers, and this flag keeps those handlers from
    ''' toggling btnApply and chkTollFree during that programmatic fill.
    ''' </summary>
    Private _loadDataComplete As Boolean = False

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Try
            AddTrace("Creating New UserConfig class Object")
            _info = New UserConfig
            AddTrace("New UserConfig class Object Created")
        Catch ex As Exception
            AddTrace("Error While creating the UserConfig class Object")
        End Try
    End Sub

    ''' <summary>
    ''' Apply saves the form's values together with whatever the last successful Login brought back.
    ''' The text-change handlers disable this button whenever the credentials are edited, so
    ''' normally it is enabled only by a successful LoadXML or by toggling the check box.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Try
            If txtUsername.Text.Trim.Length <= 0 Or txtPassword.Text.Trim.Length <= 0 Then
                MsgBox("Please enter username and password.", MsgBoxStyle.Information + MsgBoxStyle.SystemModal, Nothing)
                Exit Sub
            End If
            AddTrace("Applying the Settings made by User")
            ' ApplySettings reports its own errors and returns False instead of throwing, so the
            ' form closes on the next line either way.
            ApplySettings(False)
            AddTrace("Settings saved succesfully.")
            Close()
            AddTrace("Closing Option Form.")
        Catch ex As Exception
            AddTrace("Error while applying Settings.")
            MsgBox("Error while applying Settings. Error Detail : " & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, Nothing)
        End Try
    End Sub

    Private Sub frmOptions_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' If the UserConfig constructor failed, _info is Nothing and this call throws. The
            ' empty Catch swallows that so closing the form never fails.
            _info.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AddTrace("Loding the Settings saved in INI config file.")
        ' The empty default loader runs only when LoadSettings returned False after reporting an
        ' error.
        If LoadSettings() = False Then LoadDefaultSettings()
        AddTrace("Loding Settings Complete.")
        _loadDataComplete = True
    End Sub

    Private Sub LoadDefaultSettings()
    End Sub

    ''' <summary>
    ''' Keeps the toll-free text box editable only while the box is ticked. LoadSettings relies on
    ''' this handler to resync the text box when it changes Checked.
    ''' </summary>
    Private Sub chkTollFree_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTollFree.CheckedChanged
        If chkTollFree.Checked = True Then
            txtTollFree.Enabled = True
        ElseIf chkTollFree.Checked = False Then
            txtTollFree.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Login only checks that both fields have non-blank text, then lets LoadXML query the service
    ''' with them. Nothing is saved here; saving waits for Apply.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Try
            AddTrace("Applying the Settings made by User")
            If txtUsername.Text.Trim.Length = 0 Then
                MsgBox("Please enter User Name", MsgBoxStyle.Exclamation, "Login")
                txtUsername.Focus()
                Exit Sub
            End If
            If txtPassword.Text.Trim.Length = 0 Then
                MsgBox("Please enter Password", MsgBoxStyle.Exclamation, "Login")
                txtPassword.Focus()
                Exit Sub
            End If
            LoadXML()
        Catch ex As Exception
            AddTrace("Error while applying setting.")
            MsgBox("Error while applying setting. Error Detail : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When UsedCancel is False, this saves the credentials, the toll-free choice and any service
    ''' data to the INI file and the registry. When it is True, only the toll-free choice is
    ''' written. Errors are traced and shown, and False is returned instead of throwing.
    ''' </summary>
    Private Function ApplySettings(ByVal UsedCancel As Boolean) As Boolean
        Try
            ' Creates every section and key the rest of this method writes. ChangeValue is then
            ' always aimed at an existing entry, and the file is saved with the full structure
            ' before any values change.
            If _info.IsSectionExists("User Info") = False Then _info.AddNewSection("User Info")
            If _info.IsSectionExists("Meeting Info") = False Then _info.AddNewSection("Meeting Info")
            If _info.IsSectionExists("DATA") = False Then _info.AddNewSection("DATA")
            If _info.IsKeyExists("UserName", "User Info") = False Then _info.AddNewKey("UserName", "", "User Info")
            If _info.IsKeyExists("Password", "User Info") = False Then _info.AddNewKey("Password", "", "User Info")

            If _info.IsKeyExists("UseTollFree", "Meeting Info") = False Then _info.AddNewKey("UseTollFree", "", "Meeting Info")
            If _info.IsKeyExists("SkypeNumer", "Meeting Info") = False Then _info.AddNewKey("SkypeNumer", "", "Meeting Info")
            If _info.IsKeyExists("SkypePrefix", "Meeting Info") = False Then _info.AddNewKey("SkypePrefix", "", "Meeting Info")
            If _info.IsKeyExists("Passcode", "Meeting Info") = False Then _info.AddNewKey("Passcode", "", "Meeting Info")
            If _info.IsKeyExists("HostID", "Meeting Info") = False Then _info.AddNewKey("HostID", "", "Meeting Info")
            If _info.IsKeyExists("ModeratorSkypeNumber", "Meeting Info") = False Then _info.AddNewKey("ModeratorSkypeNumber", "", "Meeting Info")
            If _info.IsKeyExists("ModeratorTelephoneNumber", "Meeting Info") = False Then _info.AddNewKey("ModeratorTelephoneNumber", "", "Meeting Info")

            If _info.IsKeyExists("Includenumbers", "DATA") = False Then _info.AddNewKey("Includenumbers", "", "DATA")
            If _info.IsKeyExists("Excludenumbers", "DATA") = False Then _info.AddNewKey("Excludenumbers", "", "DATA")
            _info.SaveUserInfo()

            Dim strEncPass As String = ""

            If UsedCancel = False Then
                _info.UserName = txtUsername.Text.Trim()
                If txtPassword.Text.Trim.Length > 0 Then
                    ' The password is put in strPass before calling encryptPWD, which takes no
                    ' argument.
                    strPass = txtPassword.Text.Trim()
                    strEncPass = encryptPWD()
                    ' Stores only the characters before the first Chr(0) in the encrypted text.
                    _info.Password = Strings.Left(strEncPass, InStr(strEncPass, Chr(0)) - 1)
                Else
                    _info.Password = ""
                End If

                _info.UseTollFree = chkTollFree.Checked
                ' The meeting data is copied only after a Login has filled _dataSet. If the user
                ' never logged in, existing Passcode, HostID and number lists are left unchanged.
                If _dataSet IsNot Nothing AndAlso _dataSet.Tables.Count > 0 Then
                    UpdateValuesFromXML(_info)
                End If
                _info.SaveUserInfo()
                ' This runs after the username and password setters, because SaveToRegistry writes
                ' the values they cached.
                _info.SaveToRegistry()
            Else
                _info.UseTollFree = chkTollFree.Checked
                _info.SaveUserInfo()
            End If

            ' The add-in's buttons follow whether the registry entry now exists, whichever branch
            ' ran above.
            If IsELDALIORegExist() = True Then
                Globals.ThisAddIn.SetELDALIOButtons = True
            Else
                Globals.ThisAddIn.SetELDALIOButtons = False
            End If

            Return True
        Catch ex As Exception
            AddTrace("Error while applysettings the settings : Error Message : " & ex.Message)
            MsgBox("Error while applysettings the settings : Error Message : " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills the controls from the INI file through _info. It returns False only when something
    ''' throws, which makes frmOptions_Load fall back to the default loader.
    ''' </summary>
    Private Function LoadSettings() As Boolean
        Try
            Dim strDecPass As String = ""

            If chkTollFree.Checked = True Then
                txtTollFree.Enabled = True
            ElseIf chkTollFree.Checked = False Then
                txtTollFree.Enabled = False
            End If

            txtUsername.Text = _info.UserName
            ' Decryption runs only for a non-blank stored password, so an empty INI value leaves
            ' the password box empty.
            If _info.Password.Trim().Length > 0 Then
                strPass = _info.Password.Trim()
                strDecPass = decryptPWD()
            End If
            ' The decrypted password goes to the text box only: _info keeps the encrypted one, so
            ' saving the loaded settings never writes it in plain text.
            txtPassword.Text = strDecPass.Trim()
            chkTollFree.Checked = _info.UseTollFree
            Return True
        Catch ex As Exception
            AddTrace("Error while loding the seetings : Error Message : " & ex.Message)
            MsgBox("Error while loding the seetings : Error Message : " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This overload stores the password trimmed rather than cut at Chr(0). It writes to the
    ''' registry and updates the add-in buttons only when both the username and the password are
    ''' non-blank; the INI file is saved in every case.
    ''' </summary>
    Private Function ApplySettings() As Boolean
        Try
            Dim strEncPass As String = ""
            _info.UserName = txtUsername.Text.Trim()
            _info.UseTollFree = chkTollFree.Checked
            If txtPassword.Text.Trim.Length > 0 Then
                strPass = txtPassword.Text.Trim()
                strEncPass = encryptPWD()
                _info.Password = strEncPass.Trim()
            Else
                _info.Password = ""
            End If
            _info.SaveUserInfo()

            ' Because of the Not on each side, this is true only when both values are non-empty.
            ' "And" evaluates both sides.
            If Not _info.UserName.Trim.Length = 0 And Not _info.Password.Trim.Length = 0 Then
                _info.SaveToRegistry()

                If IsELDALIORegExist() = True Then
                    Globals.ThisAddIn.SetELDALIOButtons = True
                Else
                    Globals.ThisAddIn.SetELDALIOButtons = False
                End If
            End If
            Return True
        Catch ex As Exception
            AddTrace("Error While Applying the Settings : Error Message : " & ex.Message)
            MsgBox("Error while applying the settings : Error Message : " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies passcode, host id, Skype prefix and the include and exclude number lists from the
    ''' service reply into the INI keys. On Error Resume Next skips any statement that fails, such
    ''' as a missing column, and leaves that value as an empty string.
    ''' </summary>
    Private Sub UpdateValuesFromXML(ByVal ini As UserConfig)
        On Error Resume Next

        If _dataSet.Tables.Contains("PARAMETERS") Then
            If _dataSet.Tables("PARAMETERS").Rows.Count > 0 Then
                Dim strPasscode As String = ""
                Dim strHostId As String = ""
                Dim strSkyprefix As String = ""
                Dim strincludenumber As String = ""
                Dim strExcludnumber As String = ""
                Dim row As DataRow
                If _dataSet.Tables.Contains("PARAMETERS") Then
                    ' Only the first PARAMETERS row is read. The `!name` syntax looks up a column
                    ' by name.
                    strPasscode = _dataSet.Tables("PARAMETERS").Rows(0)!passcode
                    strHostId = _dataSet.Tables("PARAMETERS").Rows(0)!hostid
                    strSkyprefix = _dataSet.Tables("PARAMETERS").Rows(0)!skype_prefix
                    ' A separate includenumber table overrides the column. Each of its rows adds
                    ' its first field plus ", ", so rows 100 and 200 become "100, 200, ".
                    If _dataSet.Tables.Contains("includenumber") = False Then strincludenumber = _dataSet.Tables("PARAMETERS").Rows(0)!includenumber
                    If _dataSet.Tables.Contains("includenumber") Then
                        For Each row In _dataSet.Tables("includenumber").Rows
                            strincludenumber += row(0) & ", "
                        Next
                    End If
                    If _dataSet.Tables.Contains("excludenumber") = False Then strExcludnumber = _dataSet.Tables("PARAMETERS").Rows(0)!excludenumber
                    If _dataSet.Tables.Contains("excludenumber") Then
                        For Each row In _dataSet.Tables("excludenumber").Rows
                            strExcludnumber += row(0) & ", "
                        Next
                    End If
                Else
                    If _dataSet.Tables.Contains("includenumber") Then
                        For Each row In _dataSet.Tables("includenumber").Rows
                            strincludenumber += row(0) & ", "
                        Next
                    End If
                    If _dataSet.Tables.Contains("excludenumber") Then
                        For Each row In _dataSet.Tables("excludenumber").Rows
                            strExcludnumber += row(0) & ", "
                        Next
                    End If
                End If
                ' Cuts the trailing separator: "100, 200, " becomes "100, 200". A single value
                ' "100, " becomes "100".
                If strincludenumber.EndsWith(", ") Then
                    strincludenumber = strincludenumber.Substring(0, strincludenumber.LastIndexOf(", "))
                End If

                If strExcludnumber.EndsWith(", ") Then
                    strExcludnumber = strExcludnumber.Substring(0, strExcludnumber.LastIndexOf(", "))
                End If

                ' These writes change the in-memory INI only. ApplySettings saves the file
                ' afterwards.
                _info.ChangeValue("Passcode", "Meeting Info", strPasscode.Trim)
                _info.ChangeValue("HostID", "Meeting Info", strHostId.Trim)
                _info.ChangeValue("SkypePrefix", "Meeting Info", strSkyprefix.Trim())
                _info.ChangeValue("Includenumbers", "DATA", strincludenumber.Trim())
                _info.ChangeValue("Excludenumbers", "DATA", strExcludnumber.Trim())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Queries the service with the typed credentials and keeps the reply in a fresh DataSet. Any
    ''' failure offers a Yes/No retry, and answering Yes calls this method again, so each retry
    ''' nests one more call and replaces _dataSet.
    ''' </summary>
    Private Sub LoadXML()
        Dim DefaultURL As String = ""
        _dataSet = New DataSet("Directory")
        Try
            DefaultURL = GetDefaultURL()
            Try

                AddTrace("Trying to get data from ELDALIO")
                ' Closing the response once read frees its connection: only two may be open to the service at a time.
                Using _response As IO.Stream = GetURLDataBin(DefaultURL)
                    ' XmlReadMode.Auto builds the tables from the reply itself, so which tables
                    ' exist depends on what the service sent.
                    _dataSet.ReadXml(_response, XmlReadMode.Auto)
                End Using
                AddTrace("Data received from ELDALIO")

                ' The service reports failures as an ERROR table. The ArgumentException is not
                ' matched by the inner Catch blocks, so it reaches the outer Catch, which shows
                ' the description as the error detail.
                If _dataSet.Tables.Contains("ERROR") Then
                    Throw New ArgumentException(_dataSet.Tables("ERROR").Rows(0)!description)
                End If

                If _dataSet.Tables.Contains("STATUS") Then
                    ' Only a STATUS result of exactly "OK" counts as success. A reply without a
                    ' STATUS table is treated as a failure too.
                    If Not _dataSet.Tables("STATUS").Rows(0)!result.ToString() = "OK" Then
                        Throw New ArgumentException("Please try again.")
                    End If
                    ''If result has value of ok then button is enabled and checkbox for tollfree number is also enabled
                    btnApply.Enabled = True

                    ' Apply and the toll-free check box stay enabled only until the credentials
                    ' are edited again, because the TextChanged handlers disable them.
                    chkTollFree.Enabled = True
                    MsgBox("Account information received successfully", MsgBoxStyle.Information, Nothing)
                Else
                    Throw New ArgumentException("Please try again.")
                End If
            Catch ex As WebException
                AddTrace(ex, "While getting XML Data from ELDALIO-> ")
                If ex.Message.Trim().Length > 0 Then
                    If MsgBox("Please try again.  We could not read your account information. Error detail : " & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        LoadXML()
                    End If
                Else
                    If MsgBox("Please try again.  We could not read your account information.", MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        LoadXML()
                    End If
                End If
            Catch ex As ArgumentOutOfRangeException
                AddTrace(ex, "While getting XML Data from ELDALIO-> ")
                If ex.Message.Trim().Length > 0 Then
                    If MsgBox("Please try again.  We could not read your account information. Error detail : " & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        LoadXML()
                    End If
                Else
                    If MsgBox("Please try again.  We could not read your account information.", MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        LoadXML()
                    End If
                End If
            End Try
        Catch ex As Exception
            AddTrace(ex, "While getting XML Data from ELDALIO-> ")
            If ex.Message.Trim().Length > 0 Then
                If MsgBox("Please try again.  We could not read your account information. Error detail : " & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    LoadXML()
                End If
            Else
                If MsgBox("Please try again.  We could not read your account information.", MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    LoadXML()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This is generic function to retrieve the DATA stream for URL request similar to HTTP Post or Get.
    ''' </summary>
    ''' <param name="URL"></param>
    ''' <param name="UserName"></param>
    ''' <param name="Password"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetURLDataBin(ByVal URL As String, Optional ByRef UserName As String = "", Optional ByRef Password As String = "") As IO.Stream

        ' Returns the open response stream for a GET on URL, and the caller must close it. The
        ' Finally block only clears local references; it does not close the response or the
        ' stream.
        Dim objWebRequest As HttpWebRequest = Nothing
        Dim objWebResponse As HttpWebResponse = Nothing
        Dim objResponseStream As IO.Stream = Nothing
        Dim oNwCreds As NetworkCredential
        Try
            ' Create the web request
            objWebRequest = DirectCast(HttpWebRequest.Create(URL), HttpWebRequest)
            ' Get response
            If Len(UserName) > 0 Then
                oNwCreds = New NetworkCredential("YOUR_USERNAME", "YOUR_PASSWORD")
                objWebRequest.Credentials = oNwCreds
            End If

            objWebResponse = DirectCast(objWebRequest.GetResponse(), HttpWebResponse)

            ' Get the response stream into a reader
            objResponseStream = objWebResponse.GetResponseStream()
            Return objResponseStream
        Catch ex As Net.WebException
            AddTrace("Error : GetURLDataBin - " & ex.Message)
            ' Throw without an argument rethrows the same exception with its stack trace after
            ' tracing it, so LoadXML's handlers still see the WebException type.
            Throw
        Catch ex As Exception
            AddTrace("Error : GetURLDataBin - " & ex.Message)
            Throw
        Finally
            If objWebRequest IsNot Nothing Then
                objWebRequest = Nothing
            End If
            If objWebResponse IsNot Nothing Then
                objWebResponse = Nothing
            End If
            If objResponseStream IsNot Nothing Then
                objResponseStream = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the request URL from the trimmed text boxes. EscapeDataString keeps special
    ''' characters from breaking the query; for example, a password "a&amp;b" is sent as "a%26b"
    ''' instead of starting a new parameter.
    ''' </summary>
    Public Function GetDefaultURL() As String
        Dim DefaultURL As String
        DefaultURL = "http://plugin.conference.example/xmlapi/hscfunction.jsp" & "?username=" & Uri.EscapeDataString(txtUsername.Text.Trim()) & _
                                             "&password=" & Uri.EscapeDataString(txtPassword.Text.Trim()) & _
                                             "&vid=100&origin=outlook"
        Return DefaultURL
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' After loading, toggling toll-free enables Apply without a new Login, since only that choice
    ''' changed.
    ''' </summary>
    Private Sub chkTollFree_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTollFree.CheckStateChanged
        If _loadDataComplete Then btnApply.Enabled = True
    End Sub

    ''' <summary>
    ''' Editing the password invalidates the last Login result, so Apply and the check box stay off
    ''' until LoadXML succeeds again.
    ''' </summary>
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        If _loadDataComplete Then
            btnApply.Enabled = False
            chkTollFree.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Editing the username invalidates the last Login result in the same way.
    ''' </summary>
    Private Sub txtUsername_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUsername.TextChanged
        If _loadDataComplete Then
            btnApply.Enabled = False
            chkTollFree.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Wraps one INI file. Each getter rereads its key from the in-memory IniFile, and each setter
    ''' changes that copy. Nothing reaches the disk until SaveUserInfo runs.
    ''' </summary>
    Public Class UserConfig
        Implements IDisposable

        Private _myIni As IniFile
        Private _key As Key
        ''' <summary>
        ''' Caches the last username read or written. SaveToRegistry uses these cached fields, not
        ''' the INI file.
        ''' </summary>
        Private _userName As String = ""
        Private _password As String = ""
        Private _tollFreeNumber As String
        Private _useTollFree As Boolean

        ''' <summary>
        ''' The same path that the constructor creates the file at.
        ''' </summary>
        Public ReadOnly Property IniPath() As String
            Get
                Return ELDALIOModule.AppPath & "\" & ELDALIOModule.IniFileName
            End Get
        End Property

        Public Property UserName() As String
            Get
                ' If the key is missing, the previously cached value is returned. That value is ""
                ' before any read or write.
                _key = _myIni.GetKey("UserName", "User Info")
                If Not _key Is Nothing Then
                    _userName = _key.Value.Trim()
                End If
                Return _userName
            End Get
            Set(ByVal value As String)
                _userName = value
                _myIni.ChangeValue("UserName", "User Info", _userName)
            End Set
        End Property

        Public Property Password() As String
            Get
                ' If the key is missing, the last cached password is returned.
                _key = _myIni.GetKey("Password", "User Info")
                If Not _key Is Nothing Then
                    _password = _key.Value.Trim
                End If
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
                _myIni.ChangeValue("Password", "User Info", _password)
            End Set
        End Property

        Public Property TollFreeNumber() As String
            Get
                ' Reads the Includenumbers key from the Data section.
                _key = _myIni.GetKey("Includenumbers", "Data")
                If Not _key Is Nothing Then
                    _tollFreeNumber = _key.Value.Trim
                End If
                Return _tollFreeNumber
            End Get
            Set(ByVal value As String)
                _tollFreeNumber = value
                _myIni.ChangeValue("Includenumbers", "Data", _tollFreeNumber)
            End Set
        End Property

        ''' <summary>
        ''' An empty value gives False. A value CBool rejects, such as "abc", throws, and the Catch
        ''' also turns that into False. "True" and "False", as written by the setter, round-trip.
        ''' </summary>
        Public Property UseTollFree() As Boolean
            Get
                Try
                    _key = _myIni.GetKey("UseTollFree", "Meeting Info")
                    If Not _key Is Nothing Then
                        If _key.Value.Trim.Length > 0 Then
                            _useTollFree = CBool(_key.Value.Trim)
                        Else
                            Return False
                        End If
                    End If
                    Return _useTollFree
                Catch ex As Exception
                    Return False
                End Try
            End Get
            Set(ByVal value As Boolean)
                _useTollFree = value
                ' Stored as Boolean.ToString(), so the file holds "True" or "False".
                _myIni.ChangeValue("UseTollFree", "Meeting Info", _useTollFree.ToString())
            End Set
        End Property

        Public Sub SaveUserInfo()
            ' Writes the whole in-memory INI back to IniPath. This is the only method here that
            ' persists INI changes.
            Me._myIni.Save(Me.IniPath)
        End Sub

        Public Sub SaveToRegistry()
            ' Writes _userName and _password, which are current only after the UserName and
            ' Password properties have been read or set.
            My.Computer.Registry.CurrentUser.CreateSubKey(regKey).SetValue("UserName", _userName.Trim)
            My.Computer.Registry.CurrentUser.CreateSubKey(regKey).SetValue("Password", _password.Trim)
        End Sub

        Public Sub AddNewSection(ByVal name As String)
            ' Names are trimmed, so " DATA " and "DATA" refer to the same section.
            _myIni.AddSection(name.Trim, False)
        End Sub

        Public Sub AddNewKey(ByVal name As String, ByVal value As String, ByVal sectionname As String)
            _myIni.AddKey(name.Trim, value.Trim, sectionname.Trim, False, Nothing)
        End Sub

        ''' <summary>
        ''' Any exception from the lookup is reported as "does not exist", the same as a Nothing
        ''' result.
        ''' </summary>
        Public Function IsSectionExists(ByVal name As String) As Boolean
            Try
                If Not _myIni.GetSection(name.Trim) Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Any exception from the lookup, including one caused by a missing section, gives False.
        ''' </summary>
        Public Function IsKeyExists(ByVal name As String, ByVal sectionname As String) As Boolean
            Try
                If Not _myIni.GetKey(name.Trim, sectionname.Trim) Is Nothing Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Key, section and value are all trimmed before being written.
        ''' </summary>
        Public Sub ChangeValue(ByVal keyName As String, ByVal sectionname As String, ByVal newvalue As String)
            _myIni.ChangeValue(keyName.Trim, sectionname.Trim, newvalue.Trim)
        End Sub

        ''' <summary>
        ''' When the file is missing, it is created with the template below before loading. That
        ''' ensures IniFile always opens an existing file with every section and key the form uses.
        ''' </summary>
        Sub New()
            If Not File.Exists(ELDALIOModule.AppPath & "\" & ELDALIOModule.IniFileName) Then
                Dim strmWriter As StreamWriter
                ' File.AppendText creates the file when it does not exist, and it does not exist
                ' at this point.
                strmWriter = File.AppendText(ELDALIOModule.AppPath & "\" & ELDALIOModule.IniFileName)
                Dim iniContent As String = ""

                iniContent += "[User Info]" & vbNewLine
                iniContent += "UserName=" & vbNewLine
                iniContent += "Password=" & vbNewLine & vbNewLine
                iniContent += "[Meeting Info]" & vbNewLine
                iniContent += "UseTollFree=" & vbNewLine
                iniContent += "SkypeNumer=" & vbNewLine
                iniContent += "SkypePrefix=" & vbNewLine
                iniContent += "Passcode=" & vbNewLine
                iniContent += "HostID=" & vbNewLine
                iniContent += "ModeratorSkypeNumber=456" & vbNewLine
                iniContent += "ModeratorTelephoneNumber=1555010100" & vbNewLine & vbNewLine
                iniContent += "[Data]" & vbNewLine
                iniContent += "Includenumbers=" & vbNewLine
                iniContent += "Excludenumbers=" & vbNewLine
                strmWriter.Write(iniContent)
                strmWriter.Close()
                strmWriter = Nothing
            End If
            ' The file is loaded into memory once here. Later edits go to this copy until
            ' SaveUserInfo.
            _myIni = New IniFile(ELDALIOModule.AppPath & "\" & ELDALIOModule.IniFileName, True)
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Only the first call clears the references. Later calls just set the flag again.
            If Not Me.disposedValue Then
                If disposing Then
                    _key = Nothing
                    _myIni = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' SuppressFinalize has no effect here, since this class declares no finalizer.
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class

End Class
