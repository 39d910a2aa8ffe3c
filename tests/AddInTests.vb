Imports System.IO
Imports Microsoft.Office.Core

Public Class AddInTests

    ''' <summary>
    ''' With no user name or password in the registry, the toolbar holds the popup first and the
    ''' schedule button second, and no settings file is written yet.
    ''' </summary>
    <Fact>
    Public Sub LoadBuildsTheToolbarWithOnlyOptionsEnabledWithoutCredentials()
        Dim started As New StartedAddIn()

        Dim controls As CommandBarControl() = started.Toolbar().Controls.Cast(Of CommandBarControl)().ToArray()
        Dim popup As CommandBarPopup = Assert.IsType(Of CommandBarPopup)(controls(0))
        Assert.Equal("Manage RenveRia Account", popup.Caption)
        Dim popupControls As CommandBarControl() = popup.Controls.Cast(Of CommandBarControl)().ToArray()
        Assert.Equal({"Manage Account", "Options", "About"}, popupControls.Select(Function(c) c.Caption.Trim()))
        Assert.Equal({False, True, False}, popupControls.Select(Function(c) c.Enabled))
        Assert.Equal("Schedule RenveRia Conference", controls(1).Caption.Trim())
        Assert.False(controls(1).Enabled)
        Assert.Contains("Starting Application End", started.Log())
        Assert.False(File.Exists(started.SettingsFile))
    End Sub

    <Fact>
    Public Sub LoadWithCredentialsEnablesAllButtonsAndCopiesThemIntoTheSettingsFile()
        ' These values go into the registry key before the add-in loads, and the load copies them
        ' into the settings file checked below.
        Dim started As New StartedAddIn("carol", "0A1B2C")

        ' Button searches the toolbar and its popup alike, so one lookup serves for the three
        ' popup buttons and for the top-level schedule button.
        Assert.True({"Manage Account", "Options", "About", "Schedule RenveRia Conference"}.All(Function(c) started.Button(c).Enabled))
        Dim settings As New IniConfigration.IniFile(started.SettingsFile, True)
        Assert.Equal("carol", settings.GetKey("UserName", "User Info").Value)
        Assert.Equal("0A1B2C", settings.GetKey("Password", "User Info").Value)
    End Sub

    <Fact>
    Public Sub LoadWithoutAnExplorerReportsTheToolbarErrorAndStillStarts()
        Dim started As New StartedAddIn()
        ' After this unload the add-in logs "Explorer is closed" (see the unload test), so the
        ' reload below has no explorer to build a toolbar on.
        Microsoft.Office.Interop.Outlook.Host.Unload(started.Outlook, started.AddIn)
        Dim dialogs As New Dialogs()
        ' The failed toolbar build shows one message box, which is answered with OK so that Run
        ' can finish.
        dialogs.AnswerMessage(DialogResult.OK)

        dialogs.Run(Sub() StartedAddIn.Load(started.Outlook))

        Assert.StartsWith("Exception while Creating toolbar - ", dialogs.Messages.Single())
        ' The log holds the first start and the reload. Splitting on the shutdown marker and
        ' keeping the last piece leaves only what the reload wrote.
        Dim reloaded As String = started.Log().Split({"Shut down application End"}, StringSplitOptions.None).Last()
        Assert.Contains("Explorer can not be initialized", reloaded)
        Assert.Contains("Starting Application End", reloaded)
    End Sub

    <Fact>
    Public Sub UnloadRemovesTheToolbarAndItsControls()
        Dim started As New StartedAddIn()
        Dim toolbar As CommandBar = started.Toolbar()
        ' Single also checks that there is exactly one popup. The toolbar and popup references are
        ' kept so their controls can still be counted after the unload.
        Dim popup As CommandBarPopup = toolbar.Controls.OfType(Of CommandBarPopup)().Single()

        Microsoft.Office.Interop.Outlook.Host.Unload(started.Outlook, started.AddIn)

        ' Toolbar looks the bar up by name again, so Nothing means it is gone from the explorer's
        ' bars, not just emptied.
        Assert.Null(started.Toolbar())
        Assert.Equal(0, toolbar.Controls.Count)
        Assert.Equal(0, popup.Controls.Count)
        Assert.Contains("Explorer is closed", started.Log())
        Assert.Contains("Shut down application End", started.Log())
    End Sub

    <Fact>
    Public Sub TraceLogAppendsAndRollsOverPastOneMegabyte()
        Dim started As New StartedAddIn()
        Dim log As String = Path.Combine(started.Folder, "ELDALIOConference.txt")

        ELDALIOModule.AddTrace("first line")
        Assert.EndsWith(" :- first line", File.ReadAllText(log).TrimEnd())

        ' This is exactly 1024 * 1024 = 1,048,576 bytes, and the next trace is still appended to
        ' it. So the log rolls over only once the file is larger than this.
        File.WriteAllText(log, New String("x"c, 1024 * 1024))
        ELDALIOModule.AddTrace("at one megabyte")
        Assert.StartsWith("xxx", File.ReadAllText(log))

        ' The file is now 1,048,576 bytes plus one line. This write moves all of it, that line
        ' included, to .bak and starts a new log.
        ELDALIOModule.AddTrace("past one megabyte")
        Assert.EndsWith(" :- at one megabyte", File.ReadAllText(Path.ChangeExtension(log, ".bak")).TrimEnd())
        Assert.EndsWith(" :- past one megabyte", File.ReadAllText(log).TrimEnd())
        ' The text ahead of the first colon in the new log must hold none of the x padding.
        Assert.DoesNotContain("x", File.ReadAllText(log).Split(":"c)(0))
        Assert.DoesNotContain("at one megabyte", File.ReadAllText(log))
    End Sub

End Class
